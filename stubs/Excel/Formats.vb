' Stand-in for Microsoft Excel's object model, written for this project (a small working in-memory workbook); it is not Excel itself.
Namespace Excel

    ' Range.Font. Values are stored per cell and read from the range's top-left cell.
    Public Class RangeFont

        Private ReadOnly Owner As Range

        Friend Sub New(owner As Range)
            Me.Owner = owner
        End Sub

        Public Property Bold As Object
            Get
                Return Owner.GetFormat("Bold")
            End Get
            Set(value As Object)
                Owner.SetFormat("Bold", CBool(value))
            End Set
        End Property

        Public Property ColorIndex As Object
            Get
                Return Owner.GetFormat("ColorIndex")
            End Get
            Set(value As Object)
                Owner.SetFormat("ColorIndex", CInt(value))
            End Set
        End Property

    End Class

    ' Range.Interior (fill). Stored only.
    Public Class RangeInterior

        Private ReadOnly Owner As Range

        Friend Sub New(owner As Range)
            Me.Owner = owner
        End Sub

        Public Property Pattern As Object
            Get
                Return Owner.GetFormat("Interior.Pattern")
            End Get
            Set(value As Object)
                Owner.SetFormat("Interior.Pattern", CInt(value))
            End Set
        End Property

        Public Property PatternColorIndex As Object
            Get
                Return Owner.GetFormat("Interior.PatternColorIndex")
            End Get
            Set(value As Object)
                Owner.SetFormat("Interior.PatternColorIndex", CInt(value))
            End Set
        End Property

        Public Property Color As Object
            Get
                Return Owner.GetFormat("Interior.Color")
            End Get
            Set(value As Object)
                Owner.SetFormat("Interior.Color", CDbl(value))
            End Set
        End Property

        Public Property TintAndShade As Object
            Get
                Return Owner.GetFormat("Interior.TintAndShade")
            End Get
            Set(value As Object)
                Owner.SetFormat("Interior.TintAndShade", CDbl(value))
            End Set
        End Property

        Public Property PatternTintAndShade As Object
            Get
                Return Owner.GetFormat("Interior.PatternTintAndShade")
            End Get
            Set(value As Object)
                Owner.SetFormat("Interior.PatternTintAndShade", CDbl(value))
            End Set
        End Property

    End Class

    ' Range.Borders(index).
    Public Class RangeBorders

        Private ReadOnly Owner As Range

        Friend Sub New(owner As Range)
            Me.Owner = owner
        End Sub

        Default Public ReadOnly Property Item(Index As XlBordersIndex) As RangeBorder
            Get
                Return New RangeBorder(Owner, Index)
            End Get
        End Property

    End Class

    ' One border of a range. An edge (left 7, top 8, bottom 9, right 10) belongs to the cells along
    ' that edge; other indexes to the whole range. Weight is stored only (default xlThin).
    Public Class RangeBorder

        Private ReadOnly Area As Range
        Private ReadOnly FormatKey As String

        Friend Sub New(owner As Range, index As XlBordersIndex)
            Select Case CInt(index)
                Case 7 : Area = New Range(owner.Sheet, owner.R1, owner.C1, owner.R2, owner.C1)
                Case 8 : Area = New Range(owner.Sheet, owner.R1, owner.C1, owner.R1, owner.C2)
                Case 9 : Area = New Range(owner.Sheet, owner.R2, owner.C1, owner.R2, owner.C2)
                Case 10 : Area = New Range(owner.Sheet, owner.R1, owner.C2, owner.R2, owner.C2)
                Case Else : Area = owner
            End Select
            FormatKey = "Border" & CInt(index) & ".Weight"
        End Sub

        Public Property Weight As Object
            Get
                Return Area.GetFormat(FormatKey)
            End Get
            Set(value As Object)
                Area.SetFormat(FormatKey, CInt(value))
            End Set
        End Property

    End Class

End Namespace
