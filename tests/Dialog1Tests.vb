''' <summary>
''' Runs each job through Dialog1 as the program creates it, on documents of the SolidWorks
''' stand-in written in a new folder. The tests share the process environment, so they stay in
''' this one class and run one after another.
''' </summary>
Public Class Dialog1Tests
    Implements IDisposable

    ''' <summary>
    ''' Each instance gets its own folder under the temp path, named by a fresh GUID, so documents,
    ''' copies and the log never meet those of another test; Dispose deletes it with its contents.
    ''' </summary>
    Private ReadOnly Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName
    Private ReadOnly Messages As New StringWriter
    ''' <summary>
    ''' Kept so that Dispose can give standard error back after the constructor redirects it into
    ''' Messages.
    ''' </summary>
    Private ReadOnly StandardError As TextWriter = Console.Error
    ''' <summary>
    ''' The tests expect the log in Folder, the folder the constructor puts in XDG_CONFIG_HOME.
    ''' </summary>
    Private ReadOnly LogFile As String = Path.Combine(Folder, "Log_Separer_Configuration.txt")
    ''' <summary>
    ''' Three configurations, with A1 derived from A, so A and B are the first level; F1 is
    ''' suppressed in B and F2 in A; and there is a design table.
    ''' </summary>
    Private ReadOnly Part As String = "config" & vbTab & "A" & vbLf & "config" & vbTab & "A1" & vbTab & "A" & vbLf & "config" & vbTab & "B" & vbLf &
        "feature" & vbTab & "F1" & vbTab & "B" & vbLf & "feature" & vbTab & "F2" & vbTab & "A" & vbLf & "designtable"

    Public Sub New()
        ' This changes the whole process's environment, which is why the tests stay in one class
        ' and never run in parallel.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Folder)
        ' Messages collects what SendMsgToUser2 writes, which is the only way a test can read the
        ' dialog's messages.
        Console.SetError(Messages)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Console.SetError(StandardError)
        Directory.Delete(Folder, True)
    End Sub

    ''' <summary>Writes the document, makes it the active one (as SolidWorks gives its path, with backslashes) and opens the dialog.</summary>
    Private Function Open(ByVal name As String, ByVal content As String) As Dialog1
        File.WriteAllText(Path.Combine(Folder, name), content)
        Environment.SetEnvironmentVariable("SLDWORKS_ACTIVE_DOC", Path.Combine(Folder, name).Replace("/", "\"))
        Dim dialog As New Dialog1()
        dialog.Show()
        Return dialog
    End Function

    Private Shared Function Find(Of T As Control)(ByVal dialog As Dialog1, ByVal name As String) As T
        ' Searching nested containers too; if no control has that name, indexing (0) throws and
        ' the test fails here.
        Return CType(dialog.Controls.Find(name, True)(0), T)
    End Function

    Private Function Lines(ByVal name As String) As String()
        Return File.ReadAllLines(Path.Combine(Folder, name))
    End Function

    Private Function Files() As String()
        ' Only names with an extension starting ".sld" are listed, so the log is left out; ordinal
        ' order puts "P-A.sldprt" before "P.sldprt" because '-' (0x2D) sorts before '.' (0x2E).
        Return Directory.GetFiles(Folder, "*.sld*").Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f, StringComparer.Ordinal).ToArray()
    End Function

    <Fact>
    Public Sub OpeningOnAPartShowsCountsChecksOptionsAndLogs()
        Dim dialog As Dialog1 = Open("P.sldprt", Part)
        ' Three "config" lines give 3; A1 has a parent, so only A and B count as first level,
        ' giving 2.
        Assert.Equal("Nombre total de Configuration : 3", Find(Of Label)(dialog, "lblConfigTotal").Text)
        Assert.Equal("Nombre de configuration de premier niveau : 2", Find(Of Label)(dialog, "lblfirstlevel").Text)
        Assert.True({"chkNiveau", "chkPrefixe", "chkSuppr"}.All(Function(n) Find(Of CheckBox)(dialog, n).Checked))
        Assert.Contains("Nombre total de Configuration : 3", File.ReadAllText(LogFile))
        dialog.Dispose()
    End Sub

    <Fact>
    Public Sub LancerSavesTheBaseAndOneCopyPerFirstLevelConfiguration()
        Dim dialog As Dialog1 = Open("P.sldprt", Part)
        ' Backdating the file lets the next check prove that the base document was written again,
        ' even though its content is unchanged.
        File.SetLastWriteTime(Path.Combine(Folder, "P.sldprt"), New Date(2000, 1, 1))
        Find(Of Button)(dialog, "OK_Button").PerformClick()
        Assert.True(File.GetLastWriteTime(Path.Combine(Folder, "P.sldprt")).Year > 2000)
        Assert.Equal({"P-A.sldprt", "P-B.sldprt", "P.sldprt"}, Files())
        ' A keeps its derived A1 and loses B; F2, suppressed in A, is deleted and the design table
        ' is gone. The trailing tab comes from Write, which always adds Parent, here empty.
        Assert.Equal({"config" & vbTab & "A" & vbTab, "config" & vbTab & "A1" & vbTab & "A", "feature" & vbTab & "F1" & vbTab & "B"}, Lines("P-A.sldprt"))
        Assert.Equal({"config" & vbTab & "B" & vbTab, "feature" & vbTab & "F2" & vbTab & "A"}, Lines("P-B.sldprt"))
    End Sub

    <Fact>
    Public Sub UncheckedOptionsCopyEveryConfigurationWithoutPrefixAndKeepSuppressedFeatures()
        Dim dialog As Dialog1 = Open("P.sldprt", Part)
        For Each name As String In {"chkNiveau", "chkPrefixe", "chkSuppr"}
            Find(Of CheckBox)(dialog, name).Checked = False
        Next
        Find(Of Button)(dialog, "OK_Button").PerformClick()
        ' With the level option off, derived A1 gets its own copy; with the prefix option off,
        ' each copy is named after its configuration alone.
        Assert.Equal({"A.sldprt", "A1.sldprt", "B.sldprt", "P.sldprt"}, Files())
        Assert.Equal({"config" & vbTab & "A" & vbTab, "feature" & vbTab & "F1" & vbTab & "B", "feature" & vbTab & "F2" & vbTab & "A"}, Lines("A.sldprt"))
        ' Only the first two lines are compared: A1's copy still holds its parent A, because
        ' DeleteConfiguration2 refuses to remove a parent of the active configuration.
        Assert.Equal({"config" & vbTab & "A" & vbTab, "config" & vbTab & "A1" & vbTab & "A"}, Lines("A1.sldprt").Take(2))
    End Sub

    <Fact>
    Public Sub ForbiddenCharactersAreRemovedAndAnExistingCopyIsKept()
        File.WriteAllText(Path.Combine(Folder, "P-AB.sldprt"), "old")
        ' "A/B" gives "AB" once the slash is dropped, which collides with the file written above;
        ' "<|>" has nothing left, so its copy gets the fallback name checked below.
        Dim dialog As Dialog1 = Open("P.sldprt", "config" & vbTab & "A/B" & vbLf & "config" & vbTab & "<|>")
        Find(Of Button)(dialog, "OK_Button").PerformClick()
        Assert.Equal("old", File.ReadAllText(Path.Combine(Folder, "P-AB.sldprt")))
        ' The colliding copy takes three numeric groups after the name, and it still sorts first,
        ' since 'A' comes before 'N'.
        Assert.Matches("^P-AB-\d+-\d+-\d+\.sldprt$", Files()(0))
        Assert.Equal({"config" & vbTab & "A/B" & vbTab}, Lines(Files()(0)))
        Assert.Equal({"config" & vbTab & "<|>" & vbTab}, Lines("P-Nom par defaut.sldprt"))
    End Sub

    <Fact>
    Public Sub AnAssemblyOrALibraryFeaturePartGivesCopiesOfItsOwnType()
        Dim dialog As Dialog1 = Open("P.sldasm", "config" & vbTab & "A" & vbLf & "config" & vbTab & "B" & vbLf & "feature" & vbTab & "F" & vbTab & "B")
        Find(Of Button)(dialog, "OK_Button").PerformClick()
        Find(Of Button)(Open("L.sldlfp", "config" & vbTab & "A"), "OK_Button").PerformClick()
        ' Each copy keeps its source's extension, as GetType sees .sldlfp as a part.
        Assert.Equal({"L-A.sldlfp", "L.sldlfp", "P-A.sldasm", "P-B.sldasm", "P.sldasm"}, Files())
        Assert.Equal({"config" & vbTab & "B" & vbTab}, Lines("P-B.sldasm"))
    End Sub

    <Fact>
    Public Sub NoActiveDocumentIsReportedAndNothingIsSaved()
        ' This names a file that was never written, so ActiveDoc finds no document.
        Environment.SetEnvironmentVariable("SLDWORKS_ACTIVE_DOC", Path.Combine(Folder, "P.sldprt").Replace("/", "\"))
        Call New Dialog1().Show()
        Assert.StartsWith("Aucun fichier ouvert", Messages.ToString())
        Assert.Empty(Files())
    End Sub

    <Fact>
    Public Sub ADocumentOtherThanPartOrAssemblyIsReported()
        ' GetType returns 0 for .slddrw.
        Open("P.slddrw", "config" & vbTab & "A").Dispose()
        Assert.StartsWith("Vous ne pouvez dissocier", Messages.ToString())
    End Sub

    <Fact>
    Public Sub AFailedSaveIsReportedAndStopsTheRun()
        ' A directory under the first copy's name makes WriteAllLines throw, so Write returns 1;
        ' the file list shows B's copy is never made.
        Directory.CreateDirectory(Path.Combine(Folder, "P-A.sldprt"))
        Find(Of Button)(Open("P.sldprt", Part), "OK_Button").PerformClick()
        Assert.StartsWith("Impossible d'enregistrer le fichier : P-A", Messages.ToString())
        Assert.Equal({"P.sldprt"}, Files())
    End Sub

    <Fact>
    Public Sub ALogAboveTwoMillionBytesIsStartedAgain()
        ' One byte over two million.
        File.WriteAllText(LogFile, New String("x"c, 2000001))
        Open("P.sldprt", Part).Dispose()
        ' The upper bound shows the old content was discarded rather than appended to.
        Assert.InRange(New FileInfo(LogFile).Length, 1, 10000)
        Assert.Contains("Suppression du log : réussie", File.ReadAllText(LogFile))
    End Sub

    <Fact>
    Public Sub FermerClosesTheDialogAndWritesNoFile()
        Dim dialog As Dialog1 = Open("P.sldprt", Part)
        Find(Of Button)(dialog, "Cancel_Button").PerformClick()
        Assert.True(dialog.IsDisposed)
        ' The content is unchanged, vbLf separators included, so the file was not saved.
        Assert.Equal(Part, File.ReadAllText(Path.Combine(Folder, "P.sldprt")))
        Assert.Equal({"P.sldprt"}, Files())
    End Sub
End Class
