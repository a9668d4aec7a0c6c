<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the main window as the program's start does: the default instance that
''' MyApplication.OnCreateMainForm makes the main form, shown, with the remembered selections of
''' a new process.
''' </summary>
Friend Module Program

    Function StartProgram() As SelbeLio.SelbeLio
        SelbeLio.My.MyProject.Forms.SelbeLio = Nothing
        For Each A As String() In {SelbeLio.SelbeLio.sItem, ThisProg_e.sCatItem, ThisProg_e.sSizeItem, ThisProg_e.sChrItem, ThisProg_e.sItemname}
            Array.Clear(A, 0, A.Length)
        Next
        SelbeLio.SelbeLio.T1 = 0 : SelbeLio.SelbeLio.T2 = 0 : SelbeLio.SelbeLio.T3 = 0 : SelbeLio.SelbeLio.PI1 = 0
        SelbeLio.SelbeLio.vR1 = 50 : SelbeLio.SelbeLio.vR2 = 50
        Dim F As SelbeLio.SelbeLio = SelbeLio.My.MyProject.Forms.SelbeLio
        F.Show()
        Application.DoEvents()
        Return F
    End Function

    ''' <summary>Number of pixels that are not white in the control's drawing.</summary>
    Function InkOf(ByVal C As Control) As Integer
        Dim Bmp As New Bitmap(C.Width, C.Height)
        C.DrawToBitmap(Bmp, New Rectangle(0, 0, C.Width, C.Height))
        For x As Integer = 0 To Bmp.Width - 1
            For y As Integer = 0 To Bmp.Height - 1
                If Bmp.GetPixel(x, y).ToArgb() <> Color.White.ToArgb() Then InkOf += 1
            Next
        Next
    End Function

    ''' <summary>
    ''' Runs Act, closing each window it opens over the main window; returns each one's message
    ''' (a message box) or its title and the texts of its controls.
    ''' </summary>
    Function Answering(ByVal Act As Action) As List(Of String)
        Dim Shown As New List(Of String)
        Dim Dismiss As New Timer With {.Interval = 100}
        AddHandler Dismiss.Tick, Sub()
                                     For Each Box As Form In Application.OpenForms.Cast(Of Form).Where(Function(Fm) Not TypeOf Fm Is SelbeLio.SelbeLio).ToArray()
                                         Dim Text = Box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                         Shown.Add(If(Text Is Nothing, String.Join("|", {Box.Text}.Concat(Box.Controls.Cast(Of Control).Select(Function(c) c.Text))), Text.GetValue(Box)))
                                         Box.Close()
                                     Next
                                 End Sub
        Dismiss.Start()
        Try
            Act()
        Finally
            Dismiss.Stop()
        End Try
        Return Shown
    End Function

End Module
