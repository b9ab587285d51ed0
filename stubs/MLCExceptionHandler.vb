'*** REPLACEMENT FOR THE EXCEPTION HANDLER LIBRARY, WHICH CAN'T BE HAD: IT REPORTS ON STANDARD ERROR, OPENS NO
'*** WINDOW, AND ANSWERS WITH THE DEFAULT BUTTON, SO THAT RUNS WITH NOBODY AT THE SCREEN END.
Imports System.Windows.Forms

Namespace MLCExceptionHandler

    Public Class HandledExceptionManager

        Public Enum UserErrorDefaultButton
            [Default] = 0
            Button1 = 1
            Button2 = 2
            Button3 = 3
        End Enum

        Public Shared Function ShowDialog(ByVal strWhatHappened As String, ByVal strHowUserAffected As String, ByVal strWhatUserCanDo As String, ByVal objException As Exception, ByVal Buttons As MessageBoxButtons, ByVal Icon As MessageBoxIcon, ByVal DefaultButton As UserErrorDefaultButton) As DialogResult
            Console.Error.WriteLine(Trim(strWhatHappened & " " & strHowUserAffected & " " & strWhatUserCanDo) & " " & objException.Message)
            '*** THE ANSWER OF EACH BUTTON, FIRST BUTTON FIRST; THE DEFAULT IS THE FIRST
            Dim pAnswers As DialogResult()
            Select Case Buttons
                Case MessageBoxButtons.OKCancel
                    pAnswers = {DialogResult.OK, DialogResult.Cancel}
                Case MessageBoxButtons.AbortRetryIgnore
                    pAnswers = {DialogResult.Abort, DialogResult.Retry, DialogResult.Ignore}
                Case MessageBoxButtons.YesNoCancel
                    pAnswers = {DialogResult.Yes, DialogResult.No, DialogResult.Cancel}
                Case MessageBoxButtons.YesNo
                    pAnswers = {DialogResult.Yes, DialogResult.No}
                Case MessageBoxButtons.RetryCancel
                    pAnswers = {DialogResult.Retry, DialogResult.Cancel}
                Case Else
                    pAnswers = {DialogResult.OK}
            End Select
            Return pAnswers(Math.Min(Math.Max(DefaultButton, 1), pAnswers.Length) - 1)
        End Function
    End Class

End Namespace
