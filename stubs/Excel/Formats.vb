' Stand-in for Microsoft Excel's object model, written for this project (a small working in-memory workbook); it is not Excel itself.
Namespace Excel

    ' What Range.Font, Range.Interior and Range.Borders(index) return. The project only sets these;
    ' each setting is stored as a format of the range's cells (AutoFit reads Bold back, a reader
    ' of the sheet reads ThemeColor).
    Public Class RangeFormat

        Private ReadOnly Owner As Range

        Friend Sub New(owner As Range)
            Me.Owner = owner
        End Sub

        ' Font
        Public WriteOnly Property Bold As Object
            Set(value As Object)
                Owner.SetFormat("Bold", CBool(value))
            End Set
        End Property

        Public WriteOnly Property ColorIndex As Object
            Set(value As Object)
                Owner.SetFormat("ColorIndex", CInt(value))
            End Set
        End Property

        ' Interior
        Public WriteOnly Property Pattern As Object
            Set(value As Object)
                Owner.SetFormat("Pattern", CInt(value))
            End Set
        End Property

        Public WriteOnly Property PatternColorIndex As Object
            Set(value As Object)
                Owner.SetFormat("PatternColorIndex", CInt(value))
            End Set
        End Property

        Public Property ThemeColor As Object
            Get
                Return Owner.Sheet.GetFormat(Owner.R1, Owner.C1, "ThemeColor")
            End Get
            Set(value As Object)
                Owner.SetFormat("ThemeColor", CInt(value))
            End Set
        End Property

        Public WriteOnly Property TintAndShade As Object
            Set(value As Object)
                Owner.SetFormat("TintAndShade", CDbl(value))
            End Set
        End Property

        Public WriteOnly Property PatternTintAndShade As Object
            Set(value As Object)
                Owner.SetFormat("PatternTintAndShade", CDbl(value))
            End Set
        End Property

        ' Border (which border is not kept: nothing reads borders back)
        Public WriteOnly Property Weight As Object
            Set(value As Object)
                Owner.SetFormat("Weight", CInt(value))
            End Set
        End Property

    End Class

End Namespace
