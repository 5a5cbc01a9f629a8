' Builds a new solution tree on disk from embedded template resources named after a placeholder
' project, then personalises it. GenerateSolution validates the configuration and has
' GenerateSolutionFolders write the solution file, the two project folders, build scripts and git
' settings. RenameFolders then swaps the TestApp placeholder for the project name in every file's
' text and in file and folder names. Finally, RenameParameters fills URL and credential
' placeholders in one source file. The order matters: the parameter file path is built with the
' new project name, so that file only exists after the rename pass.
Imports System.IO

Public Module SolutionBuilderGenerator

#Region "Solution Builder"

    Public Sub GenerateSolution(configuration As SolutionBuilderConfiguration)
        ' Rejects a missing name or one containing a space, and the regex below rejects a leading
        ' digit, so 1Shop fails while Shop1 passes.
        If String.IsNullOrEmpty(configuration.ProjectName) OrElse configuration.ProjectName.Contains(" ") Then
            Throw New ArgumentException("Configuration property Name is undefined...")
        End If

        If System.Text.RegularExpressions.Regex.IsMatch(configuration.ProjectName, "^\d") Then
            Throw New ArgumentException("Configuration property Name starts with a digit")
        End If

        If String.IsNullOrEmpty(configuration.SolutionPath) Then
            Throw New ArgumentException("Configuration property Destination Directory is undefined..")
        End If

        ' Refusing an existing directory means generation always starts from an empty tree, so the
        ' recursive rename touches only freshly written template files.
        If Directory.Exists(configuration.SolutionPath) Then
            Throw New ArgumentException("Configuration Destination Directory already exists...")
        End If

        GenerateSolutionFolders(configuration)

        ' For ProjectName Shop and SolutionPath C:\Out this is
        ' C:\Out\Shop.Web.Spider\ShopSpider.cs, the path the file has after RenameFolders. If that
        ' file is absent, RenameParameters does nothing.
        Dim destFile As String = configuration.SolutionPath + String.Format("\{0}.Web.Spider\{0}Spider.cs", configuration.ProjectName)
        RenameFolders(configuration.SolutionPath, "TestApp", configuration.ProjectName)
        RenameParameters(destFile, configuration.Url, configuration.UserId, configuration.Password)
    End Sub

    ''' <summary>
    ''' This method is public and does no validation, so when called directly it will write into an
    ''' existing folder and overwrite template files of the same name.
    ''' </summary>
    Public Sub GenerateSolutionFolders(configuration As SolutionBuilderConfiguration)
        Dim destFolder As String = configuration.SolutionPath
        If Not Directory.Exists(destFolder) Then
            Directory.CreateDirectory(destFolder)
        End If

        CreateSolutionFile(destFolder)

        If Not Directory.Exists(destFolder & "\Jenkins") Then
            Directory.CreateDirectory(destFolder & "\Jenkins")
        End If
        File.WriteAllBytes(destFolder & "\Jenkins\unit-tests.groovy", Properties.Resources.unit_tests)
        File.WriteAllBytes(destFolder & "\Jenkins\verification-tests.groovy", Properties.Resources.verification_tests)
        File.WriteAllBytes(destFolder & "\Jenkins\test-report.groovy", Properties.Resources.test_report)
        File.WriteAllBytes(destFolder & "\Jenkins\functional-tests.groovy", Properties.Resources.functional_tests)
        File.WriteAllBytes(destFolder & "\Jenkins\business-tests.groovy", Properties.Resources.business_tests)

        CreateTxtFileFolder(destFolder + "\.gitattributes", Properties.Resources.gitattributes)
        CreateTxtFileFolder(destFolder + "\.gitignore", Properties.Resources.gitignore)
    End Sub

    Private Sub CreateSolutionFile(ByVal destinationFolder As String)
        File.WriteAllBytes(destinationFolder + "\TestApp.sln", Properties.Resources.Solution)

        CreateWebApiFolder(destinationFolder)
        CreateWebApiTestsFolder(destinationFolder)
    End Sub

    Private Sub CreateWebApiFolder(destinationFolder As String)
        Directory.CreateDirectory(destinationFolder + "\" + Properties.Resources.WebApiDirectory)
        Directory.CreateDirectory(destinationFolder + "\" + Properties.Resources.WebApiDirectory + "\" + Properties.Resources.PropertiesDirectory)

        CreateTxtFileFolder(destinationFolder + "\" + Properties.Resources.WebApiDirectory + "\packages.config", Properties.Resources.Api_PackagesConfig)
        ' The project file keeps the TestApp name here, and the rename pass in GenerateSolution
        ' later turns it into <ProjectName>.Web.API.csproj.
        CreateTxtFileFolder(destinationFolder + "\" + Properties.Resources.WebApiDirectory + "\TestApp.Web.API.csproj", Properties.Resources.Api_Csproj)
        CreateTxtFileFolder(destinationFolder + "\" + Properties.Resources.WebApiDirectory + "\" + Properties.Resources.PropertiesDirectory + "\AssemblyInfo.cs", Properties.Resources.Api_AssemblyInfo)
    End Sub

    Private Sub CreateWebApiTestsFolder(destinationFolder As String)
        Directory.CreateDirectory(destinationFolder + "\" + Properties.Resources.WebApiTestsDirectory)
        Directory.CreateDirectory(destinationFolder + "\" + Properties.Resources.WebApiTestsDirectory + "\" + Properties.Resources.PropertiesDirectory)

        CreateTxtFileFolder(destinationFolder + "\" + Properties.Resources.WebApiTestsDirectory + "\packages.config", Properties.Resources.ApiTests_PackagesConfig)
        CreateTxtFileFolder(destinationFolder + "\" + Properties.Resources.WebApiTestsDirectory + "\TestApp.Web.API.Tests.csproj", Properties.Resources.ApiTests_Csproj)
        CreateTxtFileFolder(destinationFolder + "\" + Properties.Resources.WebApiTestsDirectory + "\" + Properties.Resources.PropertiesDirectory + "\AssemblyInfo.cs", Properties.Resources.ApiTests_AssemblyInfo)
    End Sub

#End Region

#Region "Rename parameters"
    ''' <summary>
    ''' Reads every line into memory before opening the writer, because StreamWriter truncates the
    ''' file on open. Placeholders are replaced case-sensitively in the order DefaultUrl,
    ''' DefaultLogin, DefaultPassword, and each rewritten line ends with a newline, including the
    ''' last.
    ''' </summary>
    Public Sub RenameParameters(configurationFile As String, url As String, login As String, password As String)
        If System.IO.File.Exists(configurationFile) Then
            Dim lines As New List(Of String)
            Using sr As StreamReader = File.OpenText(configurationFile)
                Dim line As String
                While ((InlineAssignHelper(line, sr.ReadLine())) IsNot Nothing)
                    lines.Add(line)
                End While
            End Using

            Using sw As New StreamWriter(configurationFile)
                For Each line In lines
                    Dim newLine As String = line.Replace("DefaultUrl", url).Replace("DefaultLogin", login).Replace("DefaultPassword", password)
                    sw.WriteLine(newLine)
                Next
            End Using
        End If
    End Sub
#End Region

#Region "Rename folders"
    ''' <summary>
    ''' Walks the tree depth first: each file in the folder has oldName replaced in its text and
    ''' then in its file name, after which each subfolder is renamed and recursed into under its new
    ''' name. Replacement is case-sensitive and also matches inside longer names, so TestApp.Web.API
    ''' becomes Shop.Web.API.
    ''' </summary>
    Public Sub RenameFolders(destFolder As String, oldName As String, newName As String)
        If Directory.Exists(destFolder) Then
            For Each fileName In Directory.GetFiles(destFolder)
                Dim lines As New List(Of String)
                Using sr As StreamReader = File.OpenText(fileName)
                    Dim line As String
                    While ((InlineAssignHelper(line, sr.ReadLine())) IsNot Nothing)
                        lines.Add(line)
                    End While
                End Using
                ' Content is rewritten while the file still has its old path, because moving it
                ' first would leave fileName pointing at nothing.
                Using sw As New StreamWriter(fileName)
                    For Each line In lines
                        Dim newLine As String = line.Replace(oldName, newName)
                        sw.WriteLine(newLine)
                    Next
                End Using

                Dim oldFileName As String = System.IO.Path.GetFileName(fileName)
                Dim newFileName As String = oldFileName.Replace(oldName, newName)
                If oldFileName <> newFileName Then
                    Dim oldFilePath = System.IO.Path.Combine(destFolder, oldFileName)
                    Dim newFilePath = System.IO.Path.Combine(destFolder, newFileName)
                    ' File.Move throws if a file with the new name already exists in the folder.
                    System.IO.File.Move(oldFilePath, newFilePath)
                End If
            Next fileName

            ' The subfolder list is read before any rename, and the recursion uses the new name so
            ' it follows the moved folder.
            For Each subDirectoryName In Directory.GetDirectories(destFolder)
                Dim oldFolderName As String = System.IO.Path.GetFileName(subDirectoryName)
                Dim newFolderName As String = oldFolderName.Replace(oldName, newName)
                If oldFolderName <> newFolderName Then
                    Dim oldDirName = System.IO.Path.Combine(destFolder, oldFolderName)
                    Dim newDirName = System.IO.Path.Combine(destFolder, newFolderName)
                    System.IO.Directory.Move(oldDirName, newDirName)
                End If
                RenameFolders(System.IO.Path.Combine(destFolder, newFolderName), oldName, newName)
            Next subDirectoryName
        End If
    End Sub

#End Region

    ''' <summary>
    ''' File.Create truncates any existing file, and WriteLine adds one newline after the resource
    ''' text.
    ''' </summary>
    Private Sub CreateTxtFileFolder(fileToBeCreated As String, content As String)
        Using fileStream As FileStream = File.Create(fileToBeCreated)
            Using sw As New StreamWriter(fileStream)
                sw.WriteLine(content)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Lets the read loops assign each line and test it for Nothing in a single While condition.
    ''' </summary>
    Private Function InlineAssignHelper(Of T)(ByRef target As T, ByVal value As T) As T
        target = value
        Return value
    End Function

End Module
