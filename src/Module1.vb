' Starts the application and holds its shared settings. Main refuses to run a second copy, shows a
' splash form modally, records the working directory in ApplicationPath, then runs Form1's message
' loop. SmtpStruct describes one outgoing server account, and the two lookup functions search a
' list of these accounts by sender address.
Imports System.String

Module Module1

    Public Const APPLICATION_DEFAULT_TIMEOUT = 10000
    Public Const APPLICATION_DEFAULT_SMTP_PORT As Integer = 25
    Public Const APPLICATION_DEFAULT_SUBMISSION_PORT As Integer = 587
    Public ApplicationPath As String = ""
    Public ApplicationName As String = "pf4ts"
    Public ApplicationFullName As String = "Port Forward for Transmission SMTP"
    Public ApplicationCopyright As String = "Copyright(C)2009-2014 EXAMPLE WORKS,LTD"
    Public ApplicationVersion As String = "0.05u003"

    ''' <summary>
    ''' use_flag decides whether the lookups below can match an entry, and the index they return
    ''' points into the same list.
    ''' </summary>
    Public Structure SmtpStruct
        Dim smtpauth As Boolean
        Dim port As Integer
        Dim server As String
        Dim user As String
        Dim pass As String
        Dim use_flag As Boolean
        Dim from_email As String
        Dim comment As String
        Dim load_flag As Boolean

    End Structure

    Public Function is_exist_from_email(ByVal email As String, ByVal smtplist As Collections.Generic.List(Of SmtpStruct)) As Boolean
        Dim flag As Boolean = False
        Dim i As Integer

        If 0 < smtplist.Count Then
            For i = 0 To smtplist.Count - 1
                If smtplist(i).use_flag Then
                    If smtplist(i).from_email = email Then
                        flag = True
                        Exit For
                    End If
                End If
            Next
        End If

        Return flag
    End Function

    ''' <summary>
    ''' Returns the position of the first entry with use_flag set whose from_email equals email, or
    ''' -1 when none matches or the list is empty. is_exist_from_email applies the same test but
    ''' only answers yes or no.
    ''' </summary>
    Public Function get_smtp_idx_from_email(ByVal email As String, ByVal smtplist As Collections.Generic.List(Of SmtpStruct)) As Integer
        Dim idx As Integer = -1
        Dim i As Integer

        If 0 < smtplist.Count Then
            For i = 0 To smtplist.Count - 1
                If smtplist(i).use_flag Then
                    If smtplist(i).from_email = email Then
                        idx = i
                        Exit For
                    End If
                End If
            Next
        End If

        Return idx
    End Function

    ''' <summary>
    ''' GetProcessesByName includes this process, so an upper bound above 0 means at least two
    ''' processes share the name, and this one quits before showing anything.
    ''' </summary>
    Public Sub Main()
        '２重起動のチェック
        If UBound(System.Diagnostics.Process.GetProcessesByName( _
                  System.Diagnostics.Process.GetCurrentProcess.ProcessName)) > 0 Then
            'すでに起動していると判断する
            Exit Sub
        End If

        Dim splash As FrmSplash = New FrmSplash

        Dim fr As Form1

        'フォームの表示位置を指定する
        splash.StartPosition = FormStartPosition.CenterScreen
        'フォームを表示する
        splash.ShowDialog()

        ApplicationPath = IO.Directory.GetCurrentDirectory

        fr = New Form1
        System.Windows.Forms.Application.Run(fr)
    End Sub

End Module
