' Stand-in for Microsoft Word's interop assembly, which cannot be had here. Word is a host
' program and is not rebuilt: this plain class library holds only the types, members and enum
' values (Word's own) that the app's NaarWord uses. Properties keep their values, Documents.Add
' gives a document, Tables.Add a table of the asked size, and SaveAs2 writes the document's
' paragraph and cell texts as plain text to the given file, whatever format is asked for.
Imports System.Collections.Generic
Imports System.IO

Public Enum WdTableFormat
    wdTableFormatClassic1 = 4
End Enum

Public Enum WdColorIndex
    wdGray50 = 15
End Enum

Public Enum WdPaperSize
    wdPaperA4 = 7
End Enum

Public Enum WdOrientation
    wdOrientPortrait = 0
End Enum

Public Enum WdDefaultTableBehavior
    wdWord9TableBehavior = 1
End Enum

Public Enum WdAutoFitBehavior
    wdAutoFitContent = 1
End Enum

Public Enum WdTextOrientation
    wdTextOrientationHorizontal = 0
End Enum

Public Enum WdParagraphAlignment
    wdAlignParagraphLeft = 0
    wdAlignParagraphCenter = 1
End Enum

Public Enum WdUnits
    wdStory = 6
End Enum

Public Enum WdSaveFormat
    wdFormatPDF = 17
End Enum

Public Class Application
    ''' <summary>
    ''' Fixed at "16.0" in this stub, whereas Word reports the version of the copy that is
    ''' installed.
    ''' </summary>
    Public ReadOnly Property Version As String = "16.0"
    Public Property ScreenUpdating As Boolean = True
    Public ReadOnly Property Documents As Documents
    Public ReadOnly Property Selection As New Selection

    Public Sub New()
        Documents = New Documents(Me)
    End Sub

    Public Property ActiveDocument As Document

    ''' <summary>
    ''' Only clears ActiveDocument and ignores all three arguments, whereas Word closes its
    ''' documents and ends the Word process.
    ''' </summary>
    Public Sub Quit(Optional SaveChanges As Object = Nothing, Optional OriginalFormat As Object = Nothing, Optional RouteDocument As Object = Nothing)
        ActiveDocument = Nothing
    End Sub
End Class

Public Class Documents
    Private ReadOnly _application As Application

    Friend Sub New(application As Application)
        _application = application
    End Sub

    Public Function Add() As Document
        _application.ActiveDocument = New Document()
        Return _application.ActiveDocument
    End Function
End Class

Public Class Document
    Public ReadOnly Property PageSetup As New PageSetup
    Public ReadOnly Property Paragraphs As New Paragraphs
    Public ReadOnly Property Tables As New Tables

    Public Sub SaveAs2(FileName As Object, Optional FileFormat As Object = Nothing)
        Using writer As New StreamWriter(CStr(FileName))
            ' All paragraphs are written before any table and empty paragraphs are skipped, so the
            ' file does not follow the document's order as Word's own output does.
            For Each paragraph As Paragraph In Paragraphs.All
                If paragraph.Range.Text <> "" Then writer.WriteLine(paragraph.Range.Text)
            Next
            For Each table As Table In Tables.All
                For row As Integer = 1 To table.RowCount
                    Dim texts As New List(Of String)
                    For column As Integer = 1 To table.ColumnCount
                        texts.Add(table.Cell(row, column).Range.Text)
                    Next
                    writer.WriteLine(String.Join(vbTab, texts))
                Next
            Next
        End Using
    End Sub
End Class

Public Class PageSetup
    Public Property PaperSize As WdPaperSize
    Public Property LeftMargin As Single
    Public Property TopMargin As Single
    Public Property RightMargin As Single
    Public Property BottomMargin As Single
    Public Property Orientation As WdOrientation
End Class

Public Class Paragraphs
    Friend ReadOnly All As New List(Of Paragraph) From {New Paragraph}

    Default Public ReadOnly Property Item(index As Integer) As Paragraph
        Get
            Return All(index - 1)
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return All.Count
        End Get
    End Property

    Public Function Add() As Paragraph
        All.Add(New Paragraph)
        Return All(All.Count - 1)
    End Function
End Class

Public Class Paragraph
    Public Property SpaceBefore As Single
    Public Property SpaceAfter As Single
    Public ReadOnly Property Range As New Range
End Class

Public Class Range
    Public ReadOnly Property Font As New Font
    Public ReadOnly Property ParagraphFormat As New ParagraphFormat
    Public Property Orientation As WdTextOrientation
    Public Property FitTextWidth As Single
    Public Property Text As String = ""
End Class

Public Class Font
    Public Property Size As Single
    Public Property Italic As Integer
    Public Property Bold As Integer
    Public Property ColorIndex As WdColorIndex
End Class

Public Class ParagraphFormat
    Public Property Alignment As WdParagraphAlignment
End Class

Public Class Selection
    Public ReadOnly Property Range As New Range

    ''' <summary>
    ''' Always returns 0 and moves nothing, whereas Word moves the selection and returns how many
    ''' units it moved.
    ''' </summary>
    Public Function Move(Optional Unit As Object = Nothing, Optional Count As Object = Nothing) As Integer
        Return 0
    End Function
End Class

Public Class Tables
    Friend ReadOnly All As New List(Of Table)

    ''' <summary>
    ''' The range and both behaviours are ignored and the table is only added to the list, whereas
    ''' Word inserts the table at the given range.
    ''' </summary>
    Public Function Add(Range As Range, NumRows As Integer, NumColumns As Integer, Optional DefaultTableBehavior As Object = Nothing, Optional AutoFitBehavior As Object = Nothing) As Table
        All.Add(New Table(NumRows, NumColumns))
        Return All(All.Count - 1)
    End Function
End Class

Public Class Table
    Private ReadOnly _cells(,) As Cell
    Public ReadOnly Property Rows As New Rows
    Public ReadOnly Property Columns As Columns

    Friend Sub New(rowCount As Integer, columnCount As Integer)
        ReDim _cells(rowCount - 1, columnCount - 1)
        For row As Integer = 0 To rowCount - 1
            Rows.All.Add(New Row)
            For column As Integer = 0 To columnCount - 1
                _cells(row, column) = New Cell
            Next
        Next
        Columns = New Columns(columnCount)
    End Sub

    Friend ReadOnly Property RowCount As Integer
        Get
            Return _cells.GetLength(0)
        End Get
    End Property

    Friend ReadOnly Property ColumnCount As Integer
        Get
            Return _cells.GetLength(1)
        End Get
    End Property

    Public Function Cell(Row As Integer, Column As Integer) As Cell
        Return _cells(Row - 1, Column - 1)
    End Function

    ''' <summary>
    ''' Empty in this stub, whereas Word applies the predefined format to the table.
    ''' </summary>
    Public Sub AutoFormat(Optional Format As Object = Nothing, Optional ApplyBorders As Object = Nothing, Optional ApplyShading As Object = Nothing,
                          Optional ApplyFont As Object = Nothing, Optional ApplyColor As Object = Nothing, Optional ApplyHeadingRows As Object = Nothing,
                          Optional ApplyLastRow As Object = Nothing, Optional ApplyFirstColumn As Object = Nothing, Optional ApplyLastColumn As Object = Nothing,
                          Optional AutoFit As Object = Nothing)
    End Sub
End Class

Public Class Cell
    Public ReadOnly Property Range As New Range
End Class

Public Class Rows
    Friend ReadOnly All As New List(Of Row)

    Default Public ReadOnly Property Item(index As Integer) As Row
        Get
            Return All(index - 1)
        End Get
    End Property
End Class

Public Class Row
    Public Property HeadingFormat As Integer
End Class

Public Class Columns
    Private ReadOnly _all As New List(Of Column)

    Friend Sub New(count As Integer)
        For index As Integer = 1 To count
            _all.Add(New Column)
        Next
    End Sub

    Default Public ReadOnly Property Item(index As Integer) As Column
        Get
            Return _all(index - 1)
        End Get
    End Property
End Class

Public Class Column
    Public Property Width As Single = 72

    ''' <summary>
    ''' Empty here, whereas Word resizes the column to fit its content.
    ''' </summary>
    Public Sub AutoFit()
    End Sub
End Class
