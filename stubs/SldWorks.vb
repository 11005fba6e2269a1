' Stand-in for SolidWorks, the CAD system that Dialog1 drives, which can't run here. It is not part
' of the program: it holds only the members that Dialog1 calls, and works on small text documents
' (see ModelDoc2.vb).

''' <summary>
''' The running application, found by Dialog1's GetObject through its ProgId. Its active document is
''' the last one opened, or else the file named by the environment variable SLDWORKS_ACTIVE_DOC.
''' </summary>
<Runtime.InteropServices.ProgId("SldWorks.Application")>
Public Class SldWorks
    Private ReadOnly Docs As New List(Of ModelDoc2)

    Public ReadOnly Property ActiveDoc As ModelDoc2
        Get
            Dim path As String = Environment.GetEnvironmentVariable("SLDWORKS_ACTIVE_DOC")
            If Docs.Count = 0 AndAlso IO.File.Exists(path) Then Docs.Add(New ModelDoc2(path, Nothing))
            Return Docs.LastOrDefault()
        End Get
    End Property

    ''' <summary>Writes the message on standard error: there is no window to answer.</summary>
    Public Function SendMsgToUser2(ByVal message As String, ByVal icon As Integer, ByVal buttons As Integer) As Integer
        Console.Error.WriteLine(message)
        Return 0
    End Function

    ''' <summary>Opens the document in the given configuration; a missing file gives Nothing and errors 2.</summary>
    Public Function OpenDoc6(ByVal fileName As String, ByVal type As Integer, ByVal options As Integer, ByVal configuration As String, ByRef errors As Integer, ByRef warnings As Integer) As ModelDoc2
        If Not IO.File.Exists(fileName) Then
            errors = 2
            Return Nothing
        End If
        errors = 0
        Dim doc As New ModelDoc2(fileName, configuration)
        Docs.Add(doc)
        Return doc
    End Function

    Public Sub CloseDoc(ByVal name As String)
        Docs.RemoveAll(Function(d) d.GetPathName() = name)
    End Sub

    Public Sub CloseAllDocuments(ByVal includeUnsaved As Boolean)
        Docs.Clear()
    End Sub

    Public Sub ExitApp()
        Docs.Clear()
    End Sub
End Class
