' Stand-in for the GemBox.Spreadsheet library, which no package registry here serves. It holds
' only the types and members that the .xlsx and .pdf exports of MED_Datalogger call.
' SetLicense refuses every key, so no export gets past it: the properties below are plain
' auto-properties and every other method throws the same licence exception. It writes no file.

Public Class SpreadsheetLicenseException
    Inherits Exception

    Public Sub New()
        MyBase.New("The serial key is not valid.")
    End Sub
End Class

Public NotInheritable Class SpreadsheetInfo
    ''' <summary>
    ''' GemBox.Spreadsheet accepts a valid serial key and then works in its full or free mode. Here
    ''' SetLicense throws for whatever string it gets.
    ''' </summary>
    Public Shared Sub SetLicense(serialKey As String)
        Throw New SpreadsheetLicenseException()
    End Sub
End Class

Public Class ExcelFile
    ''' <summary>
    ''' In GemBox a new workbook has an empty worksheet collection ready to add to. Here a new
    ''' ExcelFile has Worksheets set to Nothing.
    ''' </summary>
    Public Property Worksheets As ExcelWorksheetCollection

    ''' <summary>
    ''' GemBox writes the workbook to the path in the format its extension names, .xlsx or .pdf
    ''' among them. Here Save only throws.
    ''' </summary>
    Public Sub Save(path As String)
        Throw New SpreadsheetLicenseException()
    End Sub
End Class

Public Class ExcelWorksheetCollection
    Public Function Add(name As String) As ExcelWorksheet
        Throw New SpreadsheetLicenseException()
    End Function
End Class

Public Class ExcelWorksheet
    Public Property PrintOptions As ExcelPrintOptions
    Public Property Cells As CellRange
    Public Property Rows As ExcelRowCollection
    Public Property Columns As ExcelColumnCollection
    Public Property Pictures As ExcelPictureCollection
    Public Property HeadersFooters As SheetHeaderFooter
    Public Property NamedRanges As NamedRangeCollection

    Public Sub InsertDataTable(table As System.Data.DataTable, options As InsertDataTableOptions)
        Throw New SpreadsheetLicenseException()
    End Sub

    Public Function CalculateMaxUsedColumns() As Integer
        Throw New SpreadsheetLicenseException()
    End Function
End Class

Public Class ExcelPrintOptions
    Public Property PrintGridlines As Boolean
    Public Property PrintHeadings As Boolean
    Public Property Portrait As Boolean
    Public Property FitWorksheetWidthToPages As Integer
    Public Property LeftMargin As Double
    Public Property RightMargin As Double
    Public Property BottomMargin As Double
    Public Property FooterMargin As Double
    Public Property PaperType As PaperType
End Class

Public Class InsertDataTableOptions
    Public Property ColumnHeaders As Boolean
    Public Property StartRow As Integer
End Class

Public Class CellRange
    Public Property Style As CellStyle

    Default Public ReadOnly Property Item(row As Integer, column As Integer) As ExcelCell
        Get
            Throw New SpreadsheetLicenseException()
        End Get
    End Property

    Public Function GetSubrange(name As String) As CellRange
        Throw New SpreadsheetLicenseException()
    End Function

    Public Function GetSubrangeAbsolute(firstRow As Integer, firstColumn As Integer, lastRow As Integer, lastColumn As Integer) As CellRange
        Throw New SpreadsheetLicenseException()
    End Function

    Public Function Filter() As AutoFilter
        Throw New SpreadsheetLicenseException()
    End Function
End Class

Public Class AutoFilter
    Public Sub Apply()
        Throw New SpreadsheetLicenseException()
    End Sub
End Class

Public Class ExcelCell
    Public Property Value As Object
    Public Property Style As CellStyle
    Public Property Hyperlink As SpreadsheetHyperlink
End Class

Public Class SpreadsheetHyperlink
    Public Property Location As String
    Public Property IsExternal As Boolean
End Class

Public Class CellStyle
    Public Property WrapText As Boolean
    Public Property FillPattern As FillPattern
    Public Property Borders As CellBorders
End Class

Public Class FillPattern
    Public Sub SetSolid(color As System.Drawing.Color)
        Throw New SpreadsheetLicenseException()
    End Sub
End Class

Public Class CellBorders
    Public Sub SetBorders(borders As MultipleBorders, color As SpreadsheetColor, style As LineStyle)
        Throw New SpreadsheetLicenseException()
    End Sub
End Class

Public Structure SpreadsheetColor
    Public Shared Function FromName(name As ColorName) As SpreadsheetColor
        Throw New SpreadsheetLicenseException()
    End Function
End Structure

Public Class ExcelRowCollection
    Public Property Count As Integer

    Default Public ReadOnly Property Item(index As Integer) As ExcelRow
        Get
            Throw New SpreadsheetLicenseException()
        End Get
    End Property

    Public Sub InsertEmpty(index As Integer)
        Throw New SpreadsheetLicenseException()
    End Sub
End Class

Public Class ExcelRow
End Class

Public Class ExcelColumnCollection
    Default Public ReadOnly Property Item(name As String) As ExcelColumn
        Get
            Throw New SpreadsheetLicenseException()
        End Get
    End Property
End Class

Public Class ExcelColumn
    Public Sub SetWidth(width As Double, unit As LengthUnit)
        Throw New SpreadsheetLicenseException()
    End Sub
End Class

Public Class ExcelPictureCollection
    Public Sub Add(path As String, left As Integer, top As Integer, width As Integer, height As Integer, unit As LengthUnit)
        Throw New SpreadsheetLicenseException()
    End Sub
End Class

Public Class SheetHeaderFooter
    Public Property FirstPage As HeaderFooterPage
    Public Property DefaultPage As HeaderFooterPage
End Class

Public Class HeaderFooterPage
    Public Property Footer As HeaderFooterPageContent
End Class

Public Class HeaderFooterPageContent
    Public Property LeftSection As HeaderFooterSection
    Public Property RightSection As HeaderFooterSection
End Class

Public Class HeaderFooterSection
    Public Function Append(text As String) As HeaderFooterSection
        Throw New SpreadsheetLicenseException()
    End Function

    Public Function Append(field As HeaderFooterFieldType) As HeaderFooterSection
        Throw New SpreadsheetLicenseException()
    End Function
End Class

Public Class NamedRangeCollection
    Public Sub SetPrintTitles(row As ExcelRow, rowCount As Integer)
        Throw New SpreadsheetLicenseException()
    End Sub
End Class

Public Enum PaperType
    A4
End Enum

<Flags>
Public Enum MultipleBorders
    Outside = 1
    Inside = 2
End Enum

Public Enum ColorName
    Black
End Enum

Public Enum LineStyle
    Thin
End Enum

Public Enum LengthUnit
    Millimeter
    Pixel
End Enum

Public Enum HeaderFooterFieldType
    PageNumber
    NumberOfPages
End Enum
