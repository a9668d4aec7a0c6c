' Shows a description of up to three items picked on SelbeLio. Each item name is found in ILTable,
' which gives its product name through PDTable and its description text. The whole text goes into
' one label. The form then sizes itself to that text and centres itself over SelbeLio. Link labels
' are placed beside each "Web Link" caption line, and a click opens the item's catalog page. Save
' writes the text to a file with those caption lines removed. The first item is left out when
' SelbeLio.LButton is checked.
Imports System.IO
Public Class Description_e

    Private Sub Description_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim PName As String
        Dim ChangeFont As New Font("Arial", 9)
        Dim wStr As String
        Dim Y2 As Int32
        Dim Y3 As Int32
        Dim Y4 As Int32

        wStr = Space(4) & "Web Link : "

        ' The links' X is the label's left edge plus the width of the indented caption. This
        ' places each link just after "Web Link : ".
        Dim lnkLocationX = DescLabel.Left + System.Windows.Forms.TextRenderer.MeasureText(wStr, ChangeFont).Width

        Dim i As Integer, LMOn As Boolean

        If SelbeLio.LButton.Checked = False Then
            ' The loop exits with i at the first entry whose name matches Item1Name.
            For i = 0 To UBound(ILTable.Itemname)
                If SelbeLio.Item1Name.Text = ILTable.Itemname(i) Then Exit For
            Next
            ' ProdCode is one-based, so subtracting 1 gives the index into ProdName.
            PName = PDTable.ProdName(ILTable.ProdCode(i) - 1) & ControlChars.NewLine _
                & ControlChars.NewLine & Space(4) & "Itemname : " & SelbeLio.Item1Name.Text _
                & ControlChars.NewLine & Space(4) & ILTable.IDTable(i).Description
            ' The combined " , &&" must be replaced first. For "A , &&B" this gives "A", a
            ' newline, then "    B". If " , " went first, "&&B" would be left over and turn into a
            ' second break, which adds a blank line.
            PName = Replace(PName, " , &&", ControlChars.NewLine & Space(4))
            PName = Replace(PName, " , ", ControlChars.NewLine & Space(4))
            PName = Replace(PName, "&&", ControlChars.NewLine & Space(4))

            ' The height is measured before the caption is appended, so Y2 is the top of the
            ' caption line where lnkItem1 is placed.
            Y2 = DescLabel.Top + System.Windows.Forms.TextRenderer.MeasureText(PName, ChangeFont).Height

            PName = PName & ControlChars.NewLine & wStr & ControlChars.NewLine

            lnkItem1.Visible = True

            LMOn = True
        Else
            lnkItem1.Visible = False
            LMOn = False
        End If

        For i = 0 To UBound(ILTable.Itemname)
            If SelbeLio.Item2Name.Text = ILTable.Itemname(i) Then Exit For
        Next

        ' The blank separator line is only needed when an item 1 block comes before item 2.
        If SelbeLio.LButton.Checked = False Then
            PName = PName & ControlChars.NewLine
        End If

        PName = PName & PDTable.ProdName(ILTable.ProdCode(i) - 1) & ControlChars.NewLine _
            & ControlChars.NewLine & Space(4) & "Itemname : " & SelbeLio.Item2Name.Text _
            & ControlChars.NewLine & Space(4) & ILTable.IDTable(i).Description
        ' The replacements run over the whole accumulated text. Earlier blocks have no separators
        ' left, so they are unchanged.
        PName = Replace(PName, " , &&", ControlChars.NewLine & Space(4))
        PName = Replace(PName, " , ", ControlChars.NewLine & Space(4))
        PName = Replace(PName, "&&", ControlChars.NewLine & Space(4))

        ' Y3 is measured the same way, so it marks the top of item 2's caption line.
        Y3 = DescLabel.Top + System.Windows.Forms.TextRenderer.MeasureText(PName, ChangeFont).Height

        PName = PName & ControlChars.NewLine & wStr & ControlChars.NewLine

        For i = 0 To UBound(ILTable.Itemname)
            If SelbeLio.Item3Name.Text = ILTable.Itemname(i) Then Exit For
        Next

        PName = PName & ControlChars.NewLine
        PName = PName & PDTable.ProdName(ILTable.ProdCode(i) - 1) & ControlChars.NewLine _
            & ControlChars.NewLine & Space(4) & "Itemname : " & SelbeLio.Item3Name.Text _
            & ControlChars.NewLine & Space(4) & ILTable.IDTable(i).Description
        PName = Replace(PName, " , &&", ControlChars.NewLine & Space(4))
        PName = Replace(PName, " , ", ControlChars.NewLine & Space(4))
        PName = Replace(PName, "&&", ControlChars.NewLine & Space(4))

        ' Y4 marks the top of item 3's caption line.
        Y4 = DescLabel.Top + System.Windows.Forms.TextRenderer.MeasureText(PName, ChangeFont).Height

        PName = PName & ControlChars.NewLine & wStr & ControlChars.NewLine

        Dim sz As Size = System.Windows.Forms.TextRenderer.MeasureText(PName, ChangeFont)

        ' The extra 40 by 90 pixels leave a margin and room for the buttons, which sit 50 pixels
        ' above the bottom.
        Me.ClientSize = New Size(sz.Width + 40, sz.Height + 90)

        ' Me.Width and Me.Height already include the new client size here, so the centring uses
        ' the final form size.
        Me.Location = New Point(SelbeLio.Location.X + (SelbeLio.Width - Me.Width) / 2, _
                               SelbeLio.Location.Y + (SelbeLio.Height - Me.Height) / 2)

        ' The two buttons sit on either side of the horizontal centre, Save starting 70 pixels
        ' left of it and Close 10 pixels right.
        DescSave.Location = New Point((Me.ClientSize.Width / 2) - 70, Me.ClientSize.Height - 50)
        DescClose.Location = New Point((Me.ClientSize.Width / 2) + 10, Me.ClientSize.Height - 50)

        If LMOn = True Then
            lnkItem1.Location = New Point(lnkLocationX, Y2)
        End If

        lnkItem2.Location = New Point(lnkLocationX, Y3)
        lnkItem3.Location = New Point(lnkLocationX, Y4)

        DescLabel.Text = PName
        ' The font is disposed only after its last use in a measurement.
        ChangeFont.Dispose()

        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedSingle

    End Sub

    Private Sub lnkItem1_LinkClicked(ByVal sender As System.Object, _
        ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkItem1.LinkClicked

        ' The item name is appended to the catalog query and the address is handed to
        ' Process.Start.
        System.Diagnostics.Process.Start( _
            "http://parts.example/catalog/detail?u=M&pn=" + SelbeLio.Item1Name.Text)

    End Sub

    Private Sub lnkItem2_LinkClicked(ByVal sender As System.Object, _
        ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkItem2.LinkClicked

        System.Diagnostics.Process.Start( _
            "http://parts.example/catalog/detail?u=M&pn=" + SelbeLio.Item2Name.Text)

    End Sub

    Private Sub lnkItem3_LinkClicked(ByVal sender As System.Object, _
        ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkItem3.LinkClicked

        System.Diagnostics.Process.Start( _
        "http://parts.example/catalog/detail?u=M&pn=" + SelbeLio.Item3Name.Text)

    End Sub

    Private Sub DescSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DescSave.Click
        Dim sfdSaveText As New SaveFileDialog
        sfdSaveText.Filter = "Data Text(*.txt)|*.txt"
        sfdSaveText.Title = "Save Description"
        sfdSaveText.RestoreDirectory = True

        If sfdSaveText.ShowDialog() = DialogResult.OK Then
            Dim swWrite As New StreamWriter(sfdSaveText.FileName)
            ' The placeholder caption lines are stripped, so the saved file holds only the item
            ' text.
            swWrite.Write(Replace(DescLabel.Text, Space(4) & "Web Link : " & ControlChars.NewLine, ""))
            swWrite.Close()
        End If
    End Sub

    Private Sub DescClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DescClose.Click
        Me.Close()
    End Sub

    Private Sub DescSave_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DescSave.MouseLeave
        ' Turning the tooltip off and back on hides any tip still showing once the pointer leaves,
        ' and tips keep working for later hovers.
        ToolTip1.Active = False
        ToolTip1.Active = True
    End Sub

    Private Sub DescClose_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DescClose.MouseLeave
        ToolTip1.Active = False
        ToolTip1.Active = True
    End Sub

End Class
