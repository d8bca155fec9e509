#!/usr/bin/env bash
# Stops what host/start.sh started.
root=$(cd "$(dirname "$0")/.." && pwd)
run="$root/.run"
[ -f "$run/nginx.pid" ] && kill "$(cat "$run/nginx.pid")" 2>/dev/null
[ -f "$run/fastcgi.pid" ] && kill "$(cat "$run/fastcgi.pid")" 2>/dev/null
[ -f "$run/smtp.pid" ] && kill "$(cat "$run/smtp.pid")" 2>/dev/null
[ -f "$run/chatbot.pid" ] && kill "$(cat "$run/chatbot.pid")" 2>/dev/null
rm -f "$run/nginx.pid" "$run/fastcgi.pid" "$run/smtp.pid" "$run/chatbot.pid"
exit 0
