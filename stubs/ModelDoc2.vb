' Stand-in for SolidWorks, the CAD system that Dialog1 drives, which can't run here. It is not part
' of the program: it holds only the members that Dialog1 calls.

''' <summary>
''' A part or assembly, kept as a text file of tab-separated lines, in order:
''' "config, name[, parent]" for each configuration (a parent makes it derived),
''' "feature, name[, configuration…]" for each feature with the configurations that suppress it,
''' and "designtable" when the document has a design table.
''' </summary>
Public Class ModelDoc2
    Private FileName As String
    Private ReadOnly Configurations As New List(Of Configuration)
    Friend ReadOnly Features As New List(Of Feature)
    Private HasDesignTable As Boolean
    Private Active As Configuration
    Public ReadOnly Property SelectionManager As New SelectionMgr
    Public ReadOnly Property Extension As New ModelDocExtension With {.Owner = Me}

    ''' <summary>Reads the file; the named configuration, or else the first one, is active.</summary>
    Friend Sub New(ByVal fileName As String, ByVal configuration As String)
        Me.FileName = fileName
        For Each line As String In IO.File.ReadAllLines(fileName)
            Dim fields() As String = line.Split(ControlChars.Tab)
            Select Case fields(0)
                Case "config"
                    Configurations.Add(New Configuration With {.Name = fields(1), .Parent = If(fields.Length > 2, fields(2), "")})
                Case "feature"
                    Features.Add(New Feature With {.Owner = Me, .Name = fields(1), .SuppressedIn = fields.Skip(2).ToArray()})
                Case "designtable"
                    HasDesignTable = True
            End Select
        Next
        Active = If(GetConfigurationByName(configuration), Configurations.FirstOrDefault())
    End Sub

    Public Function GetPathName() As String
        Return FileName
    End Function

    Public Function GetTitle() As String
        Return FileName.Substring(FileName.LastIndexOfAny({"\"c, "/"c}) + 1)
    End Function

    ''' <summary>1 for a part (a library feature part is one too), 2 for an assembly, 0 for any other file.</summary>
    Public Shadows Function [GetType]() As Integer
        Select Case LCase(IO.Path.GetExtension(FileName))
            Case ".sldprt", ".sldlfp" : Return 1
            Case ".sldasm" : Return 2
            Case Else : Return 0
        End Select
    End Function

    Public Function GetConfigurationNames() As String()
        Return Configurations.Select(Function(c) c.Name).ToArray()
    End Function

    Public Function GetConfigurationCount() As Integer
        Return Configurations.Count
    End Function

    Public Function GetConfigurationByName(ByVal name As String) As Configuration
        Return Configurations.Find(Function(c) c.Name = name)
    End Function

    Public Function GetActiveConfiguration() As Configuration
        Return Active
    End Function

    ''' <summary>Removes the configuration and those derived from it; not the active one or its parent.</summary>
    Public Function DeleteConfiguration2(ByVal name As String) As Boolean
        Dim conf As Configuration = GetConfigurationByName(name)
        If conf Is Nothing OrElse conf Is Active OrElse name = Active.Parent Then Return False
        Configurations.RemoveAll(Function(c) c Is conf OrElse c.Parent = name)
        Return True
    End Function

    Public Sub DeleteDesignTable()
        HasDesignTable = False
    End Sub

    Public Function FirstFeature() As Feature
        Return Features.FirstOrDefault()
    End Function

    Public Sub ClearSelection()
        SelectionManager.Selected.Clear()
    End Sub

    Public Function Save3(ByVal options As Integer, ByRef errors As Integer, ByRef warnings As Integer) As Boolean
        errors = Write(FileName)
        Return errors = 0
    End Function

    ''' <summary>Writes the document under a new name; with option 2 it is a copy, and the document keeps its name.</summary>
    Public Function SaveAs4(ByVal name As String, ByVal version As Integer, ByVal options As Integer, ByRef errors As Integer, ByRef warnings As Integer) As Boolean
        errors = Write(name)
        If errors = 0 AndAlso (options And 2) = 0 Then FileName = name
        Return errors = 0
    End Function

    ''' <summary>Returns 0 when the file is written, 1 when it can't be.</summary>
    Private Function Write(ByVal name As String) As Integer
        Dim lines As New List(Of String)
        For Each c As Configuration In Configurations
            lines.Add("config" & vbTab & c.Name & vbTab & c.Parent)
        Next
        For Each f As Feature In Features
            lines.Add(String.Join(vbTab, {"feature", f.Name}.Concat(f.SuppressedIn)))
        Next
        If HasDesignTable Then lines.Add("designtable")
        Try
            IO.File.WriteAllLines(name, lines)
            Return 0
        Catch ex As Exception
            Return 1
        End Try
    End Function
End Class

Public Class Configuration
    Public Property Name As String
    Friend Property Parent As String

    Public Function IsDerived() As Boolean
        Return Parent <> ""
    End Function
End Class

Public Class Feature
    Friend Owner As ModelDoc2
    Friend Name As String
    Friend SuppressedIn() As String

    ''' <summary>Whether the active configuration suppresses the feature.</summary>
    Public Function IsSuppressed() As Boolean
        Return SuppressedIn.Contains(Owner.GetActiveConfiguration()?.Name)
    End Function

    Public Function [Select](ByVal append As Boolean) As Boolean
        If Not append Then Owner.SelectionManager.Selected.Clear()
        Owner.SelectionManager.Selected.Add(Me)
        Return True
    End Function

    Public Function GetNextFeature() As Feature
        Dim i As Integer = Owner.Features.IndexOf(Me) + 1
        Return If(i < Owner.Features.Count, Owner.Features(i), Nothing)
    End Function
End Class

Public Class SelectionMgr
    Friend ReadOnly Selected As New List(Of Feature)

    Public Function GetSelectedObjectCount() As Integer
        Return Selected.Count
    End Function
End Class

Public Class ModelDocExtension
    Friend Owner As ModelDoc2

    ''' <summary>Deletes the selected features and empties the selection.</summary>
    Public Function DeleteSelection2(ByVal options As Integer) As Boolean
        Dim selected As List(Of Feature) = Owner.SelectionManager.Selected
        Dim deleted As Integer = Owner.Features.RemoveAll(Function(f) selected.Contains(f))
        selected.Clear()
        Return deleted > 0
    End Function
End Class
