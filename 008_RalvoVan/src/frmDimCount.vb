' Shows a small dialog that asks for the repeat count of a multiply dimension function, either a
' plain "times n" or one spread over a full circle. Load reads the last count from the tool's
' private options, falling back to 6 or 8. Typing then updates TempCount, regenerates the count
' strings in DimEdFunctions and refreshes the preview label. OK writes the count and the sum
' choice back to the options and to DimEdFunctions. Abort writes nothing back, but edits have
' already reached the module state. Callers must set Func, XPos and YPos before showing the form,
' because Load and Activated read them.
Option Explicit On
Friend Class frmDimCount

    Friend XPos As Integer
    Friend YPos As Integer
    Friend Func As DimEdFunctions.DimFunctions
    ''' <summary>
    ''' Last valid count parsed from Text1; a parse failure keeps the previous value rather than
    ''' resetting it.
    ''' </summary>
    Friend TempCount As Integer = 0

    Private Sub OK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CommandOK.Click

        ' The option object is fetched here and updated, so OK is where the stored counts and the
        ' sum flag are kept.
        Dim prv = DirectCast(VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)), ToolPrivateProperties)
        prv.ShowSum = cbxSum.Checked '--- Show Sum Line?
        DimEdFunctions.DoSum = cbxSum.Checked '/ Zusammenfassung (Summe Faktor)
        If Func = DimEdFunctions.DimFunctions.multiplyxn Then
            prv.DimCountNumber = Text1.Text
            DimEdFunctions.RepeatCount = TempCount
            DimEdFunctions.GenerateCountStrings(TempCount, False)
        ElseIf func = DimEdFunctions.DimFunctions.multiplyxnfullcircle Then
            prv.DimCount360Number = Text1.Text
            DimEdFunctions.RepeatCount360 = TempCount
            ' The second argument selects the full-circle strings.
            DimEdFunctions.GenerateCountStrings(TempCount, True)
            ' The checkbox is forced on and disabled for this mode in Load, so DoSum is already
            ' true here.
            DimEdFunctions.DoSum = True '--- Always add sum line for Multiply360
        End If
        prv = Nothing

        Me.Close()

    End Sub

    Private Sub Abort_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CommandAbort.Click

        Me.Close()

    End Sub

    Private Sub frmDimCount_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        ' This runs on every activation, so the form goes back to the caller's position each time
        ' it regains focus.
        Top = YPos
        Left = XPos
        Me.Text1.Focus()

    End Sub

    Private Sub DimCount_GotFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.GotFocus

        Me.Text1.SelectAll()

    End Sub

    Private Sub DimCount_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Load

        Dim nlsid As Integer

        Text = VALRETIATool.ToolNls.GetNLString("FormDimCountText.FormTitle", nlsid)

        LabelText.Text = VALRETIATool.ToolNls.GetNLString("FormDimCountText.LabelDimCount", nlsid)
        CommandOK.Text = VALRETIATool.ToolNls.GetNLString("FormDimCountText.ButtonOK", nlsid)
        CommandAbort.Text = VALRETIATool.ToolNls.GetNLString("FormDimCountText.ButtonAbort", nlsid)
        Frame1.Text = VALRETIATool.ToolNls.GetNLString("FormDimCountText.FrameResult", nlsid)
        cbxSum.Text = VALRETIATool.ToolNls.GetNLString("FormDimCountText.ShowSum", nlsid)

        Dim prv = DirectCast(VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)), ToolPrivateProperties)
        If Func = DimEdFunctions.DimFunctions.multiplyxn Then
            Text1.Text = prv.DimCountNumber
            cbxSum.Checked = prv.ShowSum
            cbxSum.Enabled = True
            ' A stored value that is not an integer (for example an empty string) falls back to 6
            ' here and to 8 in the full-circle branch.
            If Not Integer.TryParse(Text1.Text, TempCount) Then
                TempCount = 6
                Text1.Text = TempCount.ToString()
            End If
        ElseIf Func = DimEdFunctions.DimFunctions.multiplyxnfullcircle Then
            Text1.Text = prv.DimCount360Number
            cbxSum.Checked = True
            cbxSum.Enabled = False
            If Not Integer.TryParse(Text1.Text, TempCount) Then
                TempCount = 8
                Text1.Text = TempCount.ToString()
            End If
        End If
        prv = Nothing

        ' This runs after TempCount is set so the first preview uses the loaded count.
        DisplayResult()

        ' Adds the border and title size (outer minus client size) so the client area ends 3
        ' pixels past the Abort button.
        Me.Width = CommandAbort.Right + 3 + (Me.Width - Me.ClientRectangle.Width) '--- Increase/decrease the window size to fit the buttons
        Me.Height = CommandAbort.Bottom + 3 + (Me.Height - Me.ClientRectangle.Height)

    End Sub

    Private Sub Text1_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles Text1.KeyPress
        Dim KeyAscii As Integer = Asc(eventArgs.KeyChar)
        ' Keys.Return equals 13, so Enter rebuilds the strings, as does a zero character.
        If KeyAscii = System.Windows.Forms.Keys.Return Or KeyAscii = 0 Then
            Dim out As Integer = 0
            If Integer.TryParse(Text1.Text, out) Then
                TempCount = out
            End If
            ' On a failed parse this passes 0 while TempCount keeps its last valid value.
            DimEdFunctions.GenerateCountStrings(out, Func = DimEdFunctions.DimFunctions.multiplyxnfullcircle)
        End If
        If KeyAscii = 0 Then eventArgs.Handled = True
    End Sub

    Private Sub Text1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Text1.TextChanged
        Dim out As Integer = 0
        If Integer.TryParse(Text1.Text, out) Then
            TempCount = out
        End If
        ' The preview below reads TempCount, so text that is not a number still shows the last
        ' valid count.
        DimEdFunctions.GenerateCountStrings(out, Func = DimEdFunctions.DimFunctions.multiplyxnfullcircle)
        DisplayResult()
    End Sub

    Private Sub DisplayResult()
        ' With a sum line, TempCount 4 formats the prefix with 4 and 25 (100/4) and appends " 100
        ' ". Without a sum line it formats with 4 and 10 and appends " 10".
        If Func = DimEdFunctions.DimFunctions.multiplyxn Then
            If TempCount > 0 Then
                If DimEdFunctions.DoSum Then
                    LabelResult.Text = String.Format(DimEdFunctions.PrefixFormat, TempCount, 100 / TempCount) + " 100 " + DimEdFunctions.Suffix

                Else
                    LabelResult.Text = String.Format(DimEdFunctions.PrefixFormat, TempCount, 10) + " 10" + DimEdFunctions.Suffix
                End If
            Else
                LabelResult.Text = ""
            End If
        ElseIf Func = DimEdFunctions.DimFunctions.multiplyxnfullcircle Then
            ' TempCount 8 formats the angular prefix with 8 and 45 (360/8). Zero or a negative
            ' count blanks the label, which avoids dividing by zero.
            If TempCount > 0 Then
                LabelResult.Text = String.Format(DimEdFunctions.PrefixFormatAng, _
                                                 TempCount, 360.0 / TempCount) + _
                                                 DimEdFunctions.Suffix
            Else
                LabelResult.Text = ""
            End If
        Else
            LabelResult.Text = "??"
        End If
    End Sub

    Private Sub cbxSum_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxSum.CheckedChanged
        ' Takes effect at once so the preview follows. DoSum lives in the DimEdFunctions module, so
        ' this value stays set after Abort closes the form.
        DimEdFunctions.DoSum = cbxSum.Checked
        Dim count As Integer = 0
        ' If the parse fails, count stays 0 and that value goes to GenerateCountStrings.
        Integer.TryParse(Text1.Text, count)
        DimEdFunctions.GenerateCountStrings(count, _
                                            Func = DimEdFunctions.DimFunctions.multiplyxnfullcircle)
        DisplayResult()
    End Sub

End Class
