' Shows one of four graphs enlarged in a resizable window, picked by gExpanded (1 to 3 for Imp1Gp
' to Imp3Gp, 4 for AttGp). The user can copy it with a right-click, save it as an image file, or
' close the window. Loading, resizing, painting and saving all draw through DrawExpandedGraph,
' which hands the selected graph data to DrawGraphBox with ExpandedPic as the target. gExpanded
' must be set before the window is shown; other values draw nothing.
Imports System.Drawing
Imports System.Drawing.Bitmap
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Public Class Graph_e

    Private Sub Graph_Load(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles MyBase.Load

        AdjustWindow()

    End Sub

    Private Sub Graph_SizeChanged(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles MyBase.SizeChanged

        AdjustWindow()

    End Sub

    ''' <summary>
    ''' To prevent the window from being too small or to draw.
    ''' </summary>
    Private Sub AdjustWindow()
        Dim g As Graphics = ExpandedPic.CreateGraphics()

        ' Keeps the client area at least 140 by 170, so the buttons fit and the picture box keeps
        ' a positive size; a 140-wide client gives a picture width of 100.
        If Me.ClientSize.Width < 140 Then Me.ClientSize = New Size(140, Me.ClientSize.Height)
        If Me.ClientSize.Height < 170 Then Me.ClientSize = New Size(Me.ClientSize.Width, 170)

        ' Centres the two buttons 43 above the bottom edge: Save starts 70 left of centre and
        ' Close 10 right of it, so a 300-wide client puts them at 80 and 160.
        ExpandedSave.Location = New Point(CInt(Me.ClientSize.Width / 2 - 70), Me.ClientSize.Height - 43)
        ExpandedClose.Location = New Point(CInt(Me.ClientSize.Width / 2 + 10), Me.ClientSize.Height - 43)
        ' The picture box keeps a 40-pixel horizontal margin and ends 35 above the buttons; at the
        ' minimum height of 170 the buttons sit at 127 and the picture is 92 high.
        ExpandedPic.Size = New Size(Me.ClientSize.Width - 40, ExpandedSave.Top - 35)

        g.Clear(Color.White)
        DrawExpandedGraph(g)
        g.Dispose()

    End Sub

    Private Sub ExpandedPic_MouseClick(ByVal sender As Object, _
    ByVal e As System.Windows.Forms.MouseEventArgs) Handles ExpandedPic.MouseClick

        ' CopyPictureBox and put to the clipboard.

        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' Values of gExpanded outside 1 to 4 make a right-click do nothing.
            Select Case gExpanded
                Case 1
                    CopyImage(ExpandedPic, Imp1Gp)
                Case 2
                    CopyImage(ExpandedPic, Imp2Gp)
                Case 3
                    CopyImage(ExpandedPic, Imp3Gp)
                Case 4
                    CopyImage(ExpandedPic, AttGp)
            End Select
        End If

    End Sub

    Private Sub ExpandedPic_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExpandedPic.MouseLeave
        ' Switching the tooltip off and back on hides any tip still showing once the pointer
        ' leaves.
        ToolTip1.Active = False
        ToolTip1.Active = True
    End Sub

    Private Sub ExpandedSave_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExpandedSave.MouseLeave
        ToolTip1.Active = False
        ToolTip1.Active = True
    End Sub

    Private Sub ExpandedClose_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExpandedClose.MouseLeave
        ToolTip1.Active = False
        ToolTip1.Active = True
    End Sub

    Private Sub ExpandedSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExpandedSave.Click

        ' The bitmap matches the picture box's current size, so the saved image has the same
        ' dimensions as the graph on screen.
        Dim bmp As New Bitmap(ExpandedPic.Width, ExpandedPic.Height)
        Dim g As Graphics = Graphics.FromImage(bmp)
        Dim Sd1 As New SaveFileDialog()
        Sd1.Filter = "Image(*.bmp)|*.bmp|Image(*.jpg)|*.jpg"
        Sd1.Title = "Save Graph Image"
        Sd1.RestoreDirectory = True

        If Sd1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            g.Clear(Color.White)
            DrawExpandedGraph(g)
            ' Any name not ending in ".bmp", in either case, is saved as JPEG.
            If Sd1.FileName.Substring(Len(Sd1.FileName) - 4, 4).ToLower() = ".bmp" Then
                bmp.Save(Sd1.FileName, System.Drawing.Imaging.ImageFormat.Bmp)
            Else
                bmp.Save(Sd1.FileName, System.Drawing.Imaging.ImageFormat.Jpeg)
            End If
        End If
        ' These objects are disposed whether or not the dialog was cancelled.
        g.Dispose()
        bmp.Dispose()
        Sd1.Dispose()

    End Sub

    Private Sub ExpandedClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExpandedClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' To redraw the graph on the ExpandedPic box.
    ''' </summary>
    Private Sub ExpandedPic_Paint(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.PaintEventArgs) Handles ExpandedPic.Paint

        e.Graphics.Clear(Color.White)
        DrawExpandedGraph(e.Graphics)

    End Sub

    Private Sub DrawExpandedGraph(ByVal g As Graphics)
        Select Case gExpanded
            Case 1
                DrawGraphBox(g, ExpandedPic, Imp1Gp)
            Case 2
                DrawGraphBox(g, ExpandedPic, Imp2Gp)
            Case 3
                DrawGraphBox(g, ExpandedPic, Imp3Gp)
            Case 4
                DrawGraphBox(g, ExpandedPic, AttGp)
        End Select
    End Sub

End Class
