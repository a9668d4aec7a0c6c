''' <summary>
''' Stand-in for the Windows scripting component Scripting.FileSystemObject, which no machine here
''' has. CreateObject("Scripting.FileSystemObject") makes this class by its ProgId. It holds only
''' the members that Touchstone_File_Library calls, and reads the real file line by line.
''' </summary>
<System.Runtime.InteropServices.ProgId("Scripting.FileSystemObject")> _
Public Class FileSystemObject

    Public Function GetFile(ByVal FilePath As String) As ScriptFile
        Return New ScriptFile(FilePath)
    End Function

    Public Class ScriptFile
        Private ReadOnly FilePath As String

        Public Sub New(ByVal FilePath As String)
            Me.FilePath = FilePath
        End Sub

        Public Function OpenAsTextStream() As TextStream
            Return New TextStream(New IO.StreamReader(FilePath))
        End Function
    End Class

    Public Class TextStream
        Private ReadOnly Reader As IO.StreamReader

        Public Sub New(ByVal Reader As IO.StreamReader)
            Me.Reader = Reader
        End Sub

        Public ReadOnly Property AtEndOfStream As Boolean
            Get
                Return Reader.Peek() < 0
            End Get
        End Property

        Public Function ReadLine() As String
            Return Reader.ReadLine()
        End Function

        Public Sub Close()
            Reader.Close()
        End Sub
    End Class

End Class
