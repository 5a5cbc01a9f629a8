''' <summary>
''' Holds the settings for generating a solution (project name, sub-project name, URL, credentials
''' and destination path) and can fill most of them from a semicolon-separated settings file. Each
''' property is a plain wrapper over its backing field. The file loader writes through the
''' properties, so a value set earlier by code is overwritten only when its key appears in the file.
''' </summary>
Public Class SolutionBuilderConfiguration
    Private _projectName As String
    Private _subProjectName As String
    Private _url As String
    Private _userId As String
    Private _password As String
    Private _solutionPath As String

    Public Property ProjectName As String
        Get
            Return _projectName
        End Get
        Set(value As String)
            _projectName = value
        End Set
    End Property

    Public Property SubProjectName As String
        Get
            Return _subProjectName
        End Get
        Set(value As String)
            _subProjectName = value
        End Set
    End Property

    Public Property Url As String
        Get
            Return _url
        End Get
        Set(value As String)
            _url = value
        End Set
    End Property

    Public Property UserId As String
        Get
            Return _userId
        End Get
        Set(value As String)
            _userId = value
        End Set
    End Property

    Public Property Password As String
        Get
            Return _password
        End Get
        Set(value As String)
            _password = value
        End Set
    End Property

    Public Property SolutionPath As String
        Get
            Return _solutionPath
        End Get
        Set(value As String)
            _solutionPath = value
        End Set
    End Property

    ''' <summary>
    ''' Reads the file line by line as Name;Value pairs, and a missing file leaves every property
    ''' unchanged without error. Keys match case-sensitively, only the first two fields count, and a
    ''' later line with the same key wins. SubProjectName is never set here.
    ''' </summary>
    Public Sub SetupPropertiesByCommaSeparatedFile(fileName As String)
        If System.IO.File.Exists(fileName) Then
            Using sr As New System.IO.StreamReader(fileName, System.Text.Encoding.Default, True)
                Dim line As String
                While ((InlineAssignHelper(line, sr.ReadLine())) IsNot Nothing)
                    ' For example, DestinationDirectory;C:\Out;x yields three items and sets
                    ' SolutionPath to C:\Out. A line without a semicolon yields one item and is
                    ' skipped.
                    Dim lineItems As List(Of String) = line.Split(New Char() {";"c}).ToList()
                    If lineItems.Count >= 2 Then
                        Dim Name As String = lineItems(0)
                        Dim Value As String = lineItems(1)
                        If "Name".Equals(Name) Then
                            Me.ProjectName = Value
                        End If
                        If "Url".Equals(Name) Then
                            Me.Url = Value
                        End If
                        If "UserId".Equals(Name) Then
                            Me.UserId = Value
                        End If
                        If "Password".Equals(Name) Then
                            Me.Password = Value
                        End If
                        If "DestinationDirectory".Equals(Name) Then
                            Me.SolutionPath = Value
                        End If

                    End If
                End While
            End Using
        End If
    End Sub
    ''' <summary>
    ''' Assigns and returns the value, so the While condition can both store the line just read and
    ''' stop when ReadLine returns Nothing at end of file.
    ''' </summary>
    Private Shared Function InlineAssignHelper(Of T)(ByRef target As T, ByVal value As T) As T
        target = value
        Return value
    End Function

End Class
