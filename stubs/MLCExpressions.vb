'*** REPLACEMENT FOR THE MAP BOOK'S MLCExpressions LIBRARY, WHICH CAN'T BE HAD: CHECKS A LABEL EXPRESSION,
'*** MAKES ITS LABEL ($$KEY FROM A COLLECTION OF VALUES, [FIELD] FROM A TABLE ROW) AND EDITS IT IN A DIALOG.
Imports System.Drawing
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Geodatabase

Namespace MLCExpressions

    Public Class MLCExpressionEvaluator

        '*** FALSE FOR AN EMPTY EXPRESSION, AN UNPAIRED [ OR ], AND A [FIELD] THAT THE TABLE LACKS (WITH NO TABLE,
        '*** ANY [FIELD])
        Public Function VerifyExpression(ByVal pTable As ITable, ByVal sExpression As String) As Boolean
            If sExpression = "" Then Return False
            Dim iPosition As Integer = 0
            Do
                Dim iOpen As Integer = sExpression.IndexOf("["c, iPosition)
                Dim iClose As Integer = sExpression.IndexOf("]"c, iPosition)
                If iOpen < 0 Then Return iClose < 0
                If iClose < iOpen Then Return False
                Dim sField As String = sExpression.Substring(iOpen + 1, iClose - iOpen - 1)
                If sField.Contains("[") Or pTable Is Nothing Then Return False
                If pTable.Fields.FindField(sField) < 0 Then Return False
                iPosition = iClose + 1
            Loop
        End Function

        '*** EACH $$KEY WHOSE KEY IS IN THE VALUES BECOMES ITS VALUE, THE LONGEST KEY WINNING; EACH [FIELD] BECOMES
        '*** THE ROW'S VALUE (A NULL GIVES ""); ALL ELSE, $$NEWLINE INCLUDED, STAYS AS WRITTEN
        Public Function MakeLabel(ByVal pTable As ITable, ByVal pRow As IRow, ByVal sExpression As String, ByVal pValues As Collection) As String
            Dim sLabel As New System.Text.StringBuilder
            Dim i As Integer = 0
            While i < sExpression.Length
                If String.CompareOrdinal(sExpression, i, "$$", 0, 2) = 0 Then
                    Dim iEnd As Integer = i + 2
                    While iEnd < sExpression.Length AndAlso (Char.IsLetterOrDigit(sExpression(iEnd)) Or sExpression(iEnd) = "_"c)
                        iEnd += 1
                    End While
                    '*** A COLLECTION CAN'T LIST ITS KEYS: LOOK UP EACH LEADING PART, LONGEST FIRST
                    For iLength As Integer = iEnd - i - 2 To 1 Step -1
                        If pValues.Contains(sExpression.Substring(i + 2, iLength)) Then
                            sLabel.Append(CStr(pValues(sExpression.Substring(i + 2, iLength))))
                            i += 2 + iLength
                            Continue While
                        End If
                    Next
                ElseIf sExpression(i) = "["c And Not pRow Is Nothing Then
                    Dim iClose As Integer = sExpression.IndexOf("]"c, i)
                    Dim iField As Integer = -1
                    If iClose > i Then iField = pTable.Fields.FindField(sExpression.Substring(i + 1, iClose - i - 1))
                    If iField >= 0 Then
                        If Not IsDBNull(pRow.Value(iField)) Then sLabel.Append(CStr(pRow.Value(iField)))
                        i = iClose + 1
                        Continue While
                    End If
                End If
                sLabel.Append(sExpression(i))
                i += 1
            End While
            Return sLabel.ToString()
        End Function

        '*** OK RETURNS THE EDITED EXPRESSION, CANCEL RETURNS ""
        Public Function EditExpression(ByVal pTable As ITable, ByVal sExpression As String, ByVal pFields As Collection, ByVal pDescriptions As Collection) As String
            Using pDialog As New ExpressionDialog(pTable, sExpression, pFields, pDescriptions)
                If pDialog.ShowDialog() = DialogResult.OK Then Return pDialog.txtExpression.Text
            End Using
            Return ""
        End Function
    End Class

    '*** THE EXPRESSION BUILDER: THE SOURCE'S TOKENS AND THE TABLE'S FIELDS AS [NAME], THE DESCRIPTION OF THE
    '*** SELECTED TOKEN, AND THE EXPRESSION; A DOUBLE-CLICKED TOKEN GOES IN AT THE CARET
    Friend Class ExpressionDialog
        Inherits Form
        Private m_pDescriptions As Collection
        Private WithEvents lstTokens As New ListBox With {.Name = "lstTokens", .Location = New Point(8, 8), .Size = New Size(300, 160)}
        Private lblDescription As New Label With {.Name = "lblDescription", .Location = New Point(8, 172), .Size = New Size(300, 32)}
        Friend txtExpression As New TextBox With {.Name = "txtExpression", .Multiline = True, .Location = New Point(8, 208), .Size = New Size(300, 64)}
        Private cmdOK As New Button With {.Name = "cmdOK", .Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(152, 280)}
        Private cmdCancel As New Button With {.Name = "cmdCancel", .Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(233, 280)}

        Public Sub New(ByVal pTable As ITable, ByVal sExpression As String, ByVal pFields As Collection, ByVal pDescriptions As Collection)
            m_pDescriptions = pDescriptions
            Text = "Expression"
            ClientSize = New Size(316, 312)
            For Each sToken As String In pFields
                lstTokens.Items.Add(sToken)
            Next
            If Not pTable Is Nothing Then
                For i As Integer = 0 To pTable.Fields.FieldCount - 1
                    lstTokens.Items.Add("[" & pTable.Fields.Field(i).Name & "]")
                Next
            End If
            txtExpression.Text = sExpression
            Controls.AddRange(New Control() {lstTokens, lblDescription, txtExpression, cmdOK, cmdCancel})
            AcceptButton = cmdOK
            CancelButton = cmdCancel
        End Sub

        Private Sub lstTokens_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstTokens.SelectedIndexChanged
            lblDescription.Text = ""
            If m_pDescriptions.Contains(lstTokens.Text) Then lblDescription.Text = m_pDescriptions(lstTokens.Text)
        End Sub

        Private Sub lstTokens_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lstTokens.DoubleClick
            txtExpression.SelectedText = lstTokens.Text
        End Sub
    End Class

End Namespace
