' Stand-in for GemBox.Spreadsheet, which is not to be had here: only what pmXLSRanking calls. The
' reading is handed to the ExcelDataReader package.
Imports ExcelDataReader

Namespace GemBox.Spreadsheet

    Public Enum XlsxOptions
        None
    End Enum

    Public Class SpreadsheetInfo
        ' Takes the key and checks nothing: this replacement has no licence of its own.
        Public Shared Sub SetLicense(ByVal sKey As String)
        End Sub
    End Class

    Public Class ExcelFile
        Public ReadOnly Worksheets As New List(Of ExcelWorksheet)

        Shared Sub New()
            ' Without it every .xls fails on code page 1252.
            Text.Encoding.RegisterProvider(Text.CodePagesEncodingProvider.Instance)
        End Sub

        Public Sub LoadXls(ByVal sFileName As String)
            Using oStream = IO.File.OpenRead(sFileName), oReader = ExcelReaderFactory.CreateBinaryReader(oStream)
                Load(oReader)
            End Using
        End Sub

        ' Reads an unpacked .xlsx package: the folder is zipped back into a stream for the reader.
        Public Sub LoadXlsxFromDirectory(ByVal sPath As String, ByVal eOptions As XlsxOptions)
            Using oStream As New IO.MemoryStream()
                ZipFile.CreateFromDirectory(sPath, oStream)
                oStream.Position = 0
                Using oReader = ExcelReaderFactory.CreateOpenXmlReader(oStream)
                    Load(oReader)
                End Using
            End Using
        End Sub

        Private Sub Load(ByVal oReader As IExcelDataReader)
            Do
                Dim oSheet As New ExcelWorksheet
                While oReader.Read()
                    Dim oRow(oReader.FieldCount - 1) As Object
                    oReader.GetValues(oRow)
                    oSheet.Rows.Add(oRow)
                End While
                Worksheets.Add(oSheet)
            Loop While oReader.NextResult()
        End Sub
    End Class

    Public Class ExcelWorksheet
        Public ReadOnly Rows As New List(Of Object())
        Public ReadOnly Columns As New ExcelColumnCollection

        ' The value is Nothing for an empty cell, or one beyond the rows and columns read.
        Public ReadOnly Property Cells(ByVal iRow As Integer, ByVal iColumn As Integer) As ExcelCell
            Get
                Dim oCell As New ExcelCell
                If iRow < Rows.Count AndAlso iColumn < Rows(iRow).Length Then oCell.Value = Rows(iRow)(iColumn)
                Return oCell
            End Get
        End Property
    End Class

    Public Class ExcelCell
        Public Value As Object
    End Class

    Public Class ExcelColumnCollection
        ' Column letters (A, B, ..., AA, ..., XFD) to a zero-based index; a name that is no column throws.
        Default Public ReadOnly Property Item(ByVal sName As String) As ExcelColumn
            Get
                Dim iIndex As Integer = 0
                For Each c As Char In sName.ToUpperInvariant()
                    If c < "A"c OrElse c > "Z"c Then Throw New ArgumentException("No column: " & sName)
                    iIndex = iIndex * 26 + AscW(c) - AscW("A"c) + 1
                Next
                If iIndex = 0 OrElse iIndex > 16384 Then Throw New ArgumentException("No column: " & sName)
                Return New ExcelColumn With {.Cells = New CellRange With {.FirstColumnIndex = iIndex - 1}}
            End Get
        End Property
    End Class

    Public Class ExcelColumn
        Public Cells As CellRange
    End Class

    Public Class CellRange
        Public FirstColumnIndex As Integer
    End Class

End Namespace
