' Stand-in for the third-party chat-bot service that sends a patient a print's link on WhatsApp. It
' is not part of this project: this small server takes its place on 127.0.0.1 for trying and
' testing the page. Like the service it takes a GET with AuthId, Mobileno, receivername, HoCode,
' ptno, sUrlpath (the encrypted screen URL), API and Module, answers "Message Sent Successfully",
' or an error text naming what is missing or wrong, and records each message it "sends" as one line
' of its log file.
' Usage: mono ChatBot.exe PORT LOGFILE
Module ChatBot

    Private ReadOnly RequiredParameters As String() = {"AuthId", "Mobileno", "receivername", "HoCode", "ptno", "sUrlpath", "API", "Module"}

    Sub Main(ByVal args() As String)
        Dim intPort As Integer = If(args.Length > 0, CInt(args(0)), 8525)
        Dim strLogFile As String = If(args.Length > 1, args(1), "chatbot.log")
        Dim objListener As New HttpListener()
        objListener.Prefixes.Add("http://127.0.0.1:" & intPort & "/")
        objListener.Start()
        Console.WriteLine("Chat-bot stand-in listening on 127.0.0.1:" & intPort)
        Do
            Dim objContext As HttpListenerContext = objListener.GetContext()
            Dim strAnswer As String = Answer(objContext.Request.QueryString, strLogFile)
            Dim bytAnswer As Byte() = Encoding.UTF8.GetBytes(strAnswer)
            objContext.Response.ContentType = "text/plain; charset=utf-8"
            objContext.Response.ContentLength64 = bytAnswer.Length
            objContext.Response.OutputStream.Write(bytAnswer, 0, bytAnswer.Length)
            objContext.Response.Close()
        Loop
    End Sub

    ''' <summary>
    ''' Checks a message's parameters; records a good one and answers as the service does.
    ''' </summary>
    Private Function Answer(ByVal colQuery As Collections.Specialized.NameValueCollection, ByVal strLogFile As String) As String
        Dim strMissing As String = RequiredParameters.FirstOrDefault(Function(strName) (colQuery(strName) & "").Trim() = "")
        If strMissing IsNot Nothing Then Return "Invalid request: " & strMissing & " is missing"
        If Not Text.RegularExpressions.Regex.IsMatch(colQuery("Mobileno"), "^\+?[0-9]{7,15}$") Then Return "Invalid request: Mobileno is not a mobile number"
        Dim strLine As String = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & String.Concat(RequiredParameters.Select(Function(strName) " " & strName & "=" & colQuery(strName)))
        File.AppendAllText(strLogFile, strLine & Environment.NewLine)
        Return "Message Sent Successfully"
    End Function

End Module
