#!/usr/bin/env bash
# Builds the site and starts it on loopback: nginx in front of fastcgi-mono-server4, on a fresh
# SQLite database made from db/schema.sql and the rows of $EMR_DATA (default: the sample data),
# with the stand-ins of the outside services: the mail sink (Debian's python3-aiosmtpd, printing
# what it receives to .run/mail.log) and the chat-bot stand-in (stubs/chatbot, recording to
# .run/chatbot.log). Prints the URL. host/stop.sh stops it all.
set -euo pipefail
root=$(cd "$(dirname "$0")/.." && pwd)
run="$root/.run"
port=${EMR_PORT:-8471}
fcgi=${EMR_FCGI_PORT:-9471}
data=${EMR_DATA:-$root/stubs/sample-data.sql}
# The mail sink listens on the port that src/web.config sends mail to (system.net/mailSettings).
smtp=$(grep -oP '<network host="127.0.0.1" port="\K[0-9]+' "$root/src/web.config")
chat=${EMR_CHATBOT_PORT:-8525}
"$root/host/stop.sh" >/dev/null 2>&1 || true
mkdir -p "$run"

# jQuery from the npm registry (1.9.1, the served release nearest the 1.9.0 the page links).
jq="$root/src/jqueryui/js/jquery-1.9.0.js"
if [ ! -f "$jq" ]; then
    mkdir -p "$(dirname "$jq")"
    (cd "$run" && npm install --silent --no-audit --no-fund --prefix "$run/npm" jquery@1.9.1 >/dev/null)
    cp "$run/npm/node_modules/jquery/jquery.js" "$jq"
fi

# FusionCharts from the npm registry (3.12.2, the newest release with setCurrentRenderer), for the
# anaesthesia record's vitals chart.
fc="$root/src/fusioncharts"
if [ ! -f "$fc/fusioncharts.charts.js" ]; then
    mkdir -p "$fc"
    (cd "$run" && npm install --silent --no-audit --no-fund --prefix "$run/npm" fusioncharts@3.12.2 >/dev/null)
    cp "$run/npm/node_modules/fusioncharts/fusioncharts.js" "$run/npm/node_modules/fusioncharts/fusioncharts.charts.js" "$fc/"
fi

dotnet build "$root/src/App.vbproj" -nologo -v quiet -clp:ErrorsOnly
dotnet build "$root/stubs/chatbot/ChatBot.vbproj" -nologo -v quiet -clp:ErrorsOnly

mkdir -p "$root/src/App_Data"
rm -f "$root/src/App_Data/emr.db" "$root/src/App_Data/emr.log"
sqlite3 "$root/src/App_Data/emr.db" < "$root/db/schema.sql"
sqlite3 "$root/src/App_Data/emr.db" < "$data"
# The portal settings point at this site and at the chat-bot stand-in, on the ports in use.
sqlite3 "$root/src/App_Data/emr.db" "UPDATE MOBAPP_SETTINGS SET MSC_HOSTIPADDRESS = 'http://127.0.0.1:$port', msc_chatbotSendURL = 'http://127.0.0.1:$chat/SendMessage'"

# Mail sink: Debian's aiosmtpd (in Debian's own python3) prints each mail it receives.
nohup /usr/bin/python3 -u -m aiosmtpd -n -l 127.0.0.1:$smtp > "$run/mail.log" 2>&1 &
echo $! > "$run/smtp.pid"
# Chat-bot stand-in.
rm -f "$run/chatbot.log"
nohup mono "$root/stubs/chatbot/bin/ChatBot.exe" $chat "$run/chatbot.log" > "$run/chatbot.out" 2>&1 &
echo $! > "$run/chatbot.pid"

cd "$root/src"
MONO_IOMAP=all nohup fastcgi-mono-server4 /applications=/:"$root/src" /socket=tcp:127.0.0.1:$fcgi \
    /printlog=false > "$run/fastcgi.log" 2>&1 &
echo $! > "$run/fastcgi.pid"

sed -e "s#@RUN@#$run#g" -e "s#@PORT@#$port#g" -e "s#@FCGI@#$fcgi#g" "$root/host/nginx.conf" > "$run/nginx.conf"
sed -i "s#^    server {#    server {\n        root $root/src;#" "$run/nginx.conf"
nginx -c "$run/nginx.conf" -p "$run"

url="http://127.0.0.1:$port/EMR/PrintPreview.aspx"
for i in $(seq 1 120); do
    code=$(curl -s -o /dev/null -w '%{http_code}' "$url?Page=PATIENTINFO" || true)
    [ "$code" != "000" ] && [ "$code" != "502" ] && break
    sleep 1
done
for p in $smtp $chat; do
    for i in $(seq 1 30); do (exec 3<>/dev/tcp/127.0.0.1/$p) 2>/dev/null && break; sleep 0.5; done
done
echo "Site: $url?Page=PATIENTINFO&PT_NO=P1001&DoCode=D01 (sign in at http://127.0.0.1:$port/SignIn.aspx)"
