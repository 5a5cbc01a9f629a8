Option Strict On

Imports System.IO
Imports System.Net

Public Module GenericHtmlUtilities

#Region "CreateStyleSheetCodeLines"
''' <summary>
''' Creates a list with code lines for a embedded style sheet to put in the head.
''' </summary>
Public Function CreateStyleSheetCodeLines() As List(Of String)
   Dim listOfLines As List(Of String) = New List(Of String)

   ' Braces are doubled because these are interpolated strings. The class names "List" and "odd"
   ' are emitted by the table generators below, so renaming one side breaks their styling.
   listOfLines.Add($"<style>")
   listOfLines.Add($"body {{ font-family: Arial; padding-left: 12px; padding-right: 12px; font-size: 15px; }}")
   listOfLines.Add($"h1 {{ font-family: Arial; color: #BA9D5F; font-size: 30px; margin-top: 16px; margin-bottom: 0px; }}")
   listOfLines.Add($"h2 {{ margin-bottom: 8px; }}")
   listOfLines.Add($"table {{ border-collapse: collapse; }}")
   listOfLines.Add($"tr.odd {{ background-color: whitesmoke; }}")
   listOfLines.Add($"th, td {{ padding: 5px; }}")
   listOfLines.Add($"td.List {{ padding: 4px; padding-right: 12px; }}")
   listOfLines.Add($"th {{ background-color: #2471A3; color: white; }}")
   listOfLines.Add($"td.steps1 {{ padding: 2px; color: gray }}")
   listOfLines.Add($"td.steps2 {{ padding: 2px; padding-left: 10px; color: gray; font-style: italic; }}")
   listOfLines.Add($"td.steps3 {{ padding: 2px; padding-left: 10px; }}")
   listOfLines.Add($"td.steps4 {{ padding: 2px; padding-left: 10px; font-style: italic; color: gray; }}")
   listOfLines.Add($"td.status {{ font-size: 13px; font-family: Verdana; padding: 20px; padding-left: 75px; padding-right: 75px; text-align: center; vertical-align: bottom; }}")
   listOfLines.Add($"span.statusPercentage {{ font-size: 42px; }}")
   listOfLines.Add($"span.statusText {{ font-size: 26px; color: gray; }}")
   listOfLines.Add($"div.codebox {{ padding: 4px; border: 1px solid darkgray; background-color: whitesmoke; }}")
   listOfLines.Add($"div.Passed {{ text-shadow: 2px 2px 8px darkgreen; }}")
   listOfLines.Add($"div.Skipped {{ text-shadow: 2px 2px 8px yellow; }}")
   listOfLines.Add($"div.Failed {{ text-shadow: 2px 2px 8px darkred; }}")
   listOfLines.Add($"div.Inconclusive {{ text-shadow: 2px 2px 8px orange; }}")
   listOfLines.Add($"div.Content {{ padding: 8px; }}")
   listOfLines.Add($"div.Header {{ padding: 10px; font-size: 24px; background-color: #8c8c8c; color: whitesmoke; text-align: left; }}")
   listOfLines.Add($"div.Footer {{ padding: 10px; font-size: 12px; font-weight: bold; background-color: #8c8c8c; color: whitesmoke; text-align: center; }}")
   listOfLines.Add($"ul.List {{ list-style-type: none; }}")
   listOfLines.Add($"ul.Tree {{ list-style-type: square; }}")
   listOfLines.Add($"</style>")

   Return listOfLines
End Function
#End Region

#Region "SaveListOfLinesAsFile"
''' <summary>
''' Simply saves a list of lines as file.
''' </summary>
''' <param name="fileName">Target filename.</param>
''' <param name="listOfLines">Code lines in a list.</param>
''' <remarks>
''' The directory of the file must already exist.
''' </remarks>
Public Sub SaveListOfLinesAsFile(fileName As String, listOfLines As List(Of String))
   If (String.IsNullOrEmpty(fileName)) Then Throw New ArgumentNullException("Filename must have a value...")
   ' A bare file name with no directory part fails this check too, so callers must pass a path
   ' that includes a directory.
   If (Not Directory.Exists(Path.GetDirectoryName(fileName))) Then Throw New DirectoryNotFoundException("Directory '" & Path.GetDirectoryName(fileName) & "' must exist...")

   ' An existing file is overwritten. The writer uses the StreamWriter default encoding, UTF-8
   ' without a byte order mark.
   Using sw As StreamWriter = New StreamWriter(fileName)
      For Each line As String In listOfLines
         sw.WriteLine(line)
      Next
   End Using
End Sub
#End Region

#Region "CreatePageCodeLines"
''' <summary>
''' Creates the HTML lines of a whole page around the given head and body lines.
''' </summary>
Public Function CreatePageCodeLines(listOfBodyLines As List(Of String), listOfHeadLines As List(Of String)) As List(Of String)
   Dim listOfLines As List(Of String) = New List(Of String)

   listOfLines.Add($"<!DOCTYPE html>")
   listOfLines.Add($"<html>")
   listOfLines.Add($"<head>")

   ' The body comes first in the parameter list but is written after the head. Neither list may be
   ' null, because AddRange throws on it.
   listOfLines.AddRange(listOfHeadLines)

   listOfLines.Add($"</head>")
   listOfLines.Add($"<body>")

   listOfLines.AddRange(listOfBodyLines)

   listOfLines.Add($"</body>")
   listOfLines.Add($"</html>")

   Return listOfLines
End Function
#End Region

#Region "CreateHeadingCodeLines"
''' <summary>
''' Holds the html line to create a heading.
''' </summary>
Public Function CreateHeadingCodeLines(name As String) As List(Of String)
   Dim listOfLines As List(Of String) = New List(Of String)

   ' The name is encoded so characters such as "<" or "&" in table names cannot break the markup.
   If (Not String.IsNullOrWhiteSpace(name)) Then listOfLines.Add($"<h2>{WebUtility.HtmlEncode(name)}</h2>")
   Return listOfLines
End Function
#End Region

#Region "GenerateTableAsPropertiesCodeLines"
''' <summary>
''' Generates the code lines for a HTML table.
''' </summary>
''' <param name="dataTable">The DataTable.</param>
''' <param name="alignTextNumbers">Align numbers to the right?</param>
''' <remarks>
''' Output:
''' <table border='0'>
''' <tbody>
''' <tr valign='top'>
''' <td class='List'><b>Some</b></td>
''' <td class='List'>OK</td>
''' </tr>
''' </tbody>
''' </table>
''' Styling of "List" - see style sheet.
''' Example usage:
''' GenerateTableAsPropertiesCodeLines(dataTable)
''' </remarks>
Public Function GenerateTableAsPropertiesCodeLines(dataTable As DataTable, Optional alignTextNumbers As Boolean = True) As List(Of String)
   Dim listOfLines As List(Of String) = New List(Of String)

   ' An empty table gives no lines at all, not even its heading. A null table throws here.
   If (dataTable.Rows.Count = 0) Then Return listOfLines ' Nothing to do.

   ' Tables with a blank TableName get no heading, because CreateHeadingCodeLines returns an empty
   ' list for them.
   listOfLines.AddRange(CreateHeadingCodeLines(dataTable.TableName))

   listOfLines.Add($"<table border='0'>")
      listOfLines.Add($"<tbody>")
         For Each row As DataRow In dataTable.Rows
            listOfLines.Add($"<tr valign='top'>")

            Dim columnIndex As Integer = 0
            For Each column As DataColumn In dataTable.Columns
               ' Cells are written as given, so callers can put links, pictures and markup in them
               ' and encode plain text themselves.
               Dim value As String = row.Item(column.ColumnName).ToString()

               ' The first column is treated as the property name and shown bold. Every later
               ' column is a value and is the only kind that can be right-aligned.
               If (columnIndex = 0) Then
                  listOfLines.Add($"<td class='List'><b>{value}</b></td>")
               Else
                  If (alignTextNumbers AndAlso IsTextNumber(value)) Then
                     listOfLines.Add($"<td class='List' align='right'>{value}</td>")
                  Else
                     listOfLines.Add($"<td class='List'>{value}</td>")
                  End If
               End If

               columnIndex += 1
            Next

            listOfLines.Add($"</tr>")
         Next
      listOfLines.Add($"</tbody>")
   listOfLines.Add($"</table>")

   Return listOfLines
End Function
#End Region

#Region "GenerateTableAsGridCodeLines"
''' <summary>
''' Generates the code lines for a HTML table.
''' </summary>
''' <param name="dataTable">The DataTable.</param>
''' <remarks>
''' Output:
''' <table border='1'>
''' <thead>
''' <tr>
''' <th>Name</th>
''' <th>Value[0]</th>
''' <th>Value[1]</th>
''' </tr>
''' </thead>
''' <tbody>
''' <tr>
''' <td>Some</td>
''' <td>OK</td>
''' <td align='center'>1</td>
''' </tr>
''' <tr class='odd'>
''' <td>Else</td>
''' <td>OK</td>
''' <td align='center'>2</td>
''' </tr>
''' </tbody>
''' </table>
''' Example usage:
''' GenerateTableAsGridCodeLines(dataTable)
''' </remarks>
Public Function GenerateTableAsGridCodeLines(dataTable As DataTable) As List(Of String)
   Dim listOfLines As List(Of String) = New List(Of String)

   If (dataTable.Rows.Count = 0) Then Return listOfLines ' Nothing to do.

   listOfLines.AddRange(CreateHeadingCodeLines(dataTable.TableName))

   listOfLines.Add($"<table border='1'>")

      listOfLines.Add($"<thead>")
         listOfLines.Add($"<tr>")
            For Each column As DataColumn In dataTable.Columns
               Dim header As String = column.ColumnName
               ' DataColumn.Caption falls back to ColumnName when never set, so this only keeps
               ' ColumnName when the caption was set to an empty string.
               If (Not String.IsNullOrEmpty(column.Caption)) Then header = column.Caption
               listOfLines.Add($"<th>{WebUtility.HtmlEncode(header)}</th>")
            Next
         listOfLines.Add($"</tr>")
      listOfLines.Add($"</thead>")

      listOfLines.Add($"<tbody>")

      Dim rowIndex As Integer = 0
      For Each row As DataRow In dataTable.Rows

         ' The first data row (rowIndex = 0) stays plain and every second row gets the "odd" class,
         ' which the style sheet shades whitesmoke to stripe the grid.
         If (rowIndex Mod 2 = 0) Then ' even.
            listOfLines.Add($"<tr>")
         Else
            listOfLines.Add($"<tr class='odd'>")
         End If

            For Each col As DataColumn In dataTable.Columns
               ' DBNull becomes an empty string here, so missing values give empty, left-aligned
               ' cells. Cells are written as given, as in the properties table.
               Dim value As String = row.Item(col.ColumnName).ToString()
               If (IsTextNumber(value)) Then
                  listOfLines.Add($"<td align='center'>{value}</td>")
               Else
                  listOfLines.Add($"<td>{value}</td>")
               End If
            Next

         listOfLines.Add($"</tr>")
         rowIndex += 1
      Next

      listOfLines.Add($"</tbody>")
   listOfLines.Add($"</table>")

   Return listOfLines
End Function
#End Region

#Region "IsTextNumber"
''' <summary>
''' Determines whether a value could be a number. (helper for alignment)
''' </summary>
''' <param name="text">The value to check.</param>
Friend Function IsTextNumber(text As String) As Boolean
   Dim resultInt As Int32 = 0
   Dim resultDouble As Double = 0.0
   Dim resultDecimal As Decimal = Nothing
   Dim resultLong As Int64 = 0
   Dim resultByte As Byte = 0
   Dim resultShort As Int16 = 0
   Dim resultFloat As Single = 0.0

   ' Parsing uses the current culture, so "1,5" or "1.000" may count as a number on one machine
   ' and not another. Double.TryParse also accepts the culture's NaN and infinity symbols, while
   ' null, empty or blank text gives False.
   Return Int32.TryParse(text, resultInt) OrElse
                   Double.TryParse(text, resultDouble) OrElse
                   Decimal.TryParse(text, resultDecimal) OrElse
                   Int64.TryParse(text, resultLong) OrElse
                   Byte.TryParse(text, resultByte) OrElse
                   Int16.TryParse(text, resultShort) OrElse
                   Single.TryParse(text, resultFloat)
End Function
#End Region

End Module
