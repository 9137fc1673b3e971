' STAND-IN for Microsoft.VisualBasic.PowerPacks (the shapes library), which can't be had here.
' Only what FrmMain's designer uses: a ShapeContainer control that paints its oval shapes,
' each in its FillColor, and repaints when a FillColor changes.
Imports System.Drawing
Imports System.Windows.Forms

Namespace Microsoft.VisualBasic.PowerPacks

    ''' <summary>
    ''' Only the outline is drawn in black with a one-pixel pen in this stub, as it has no
    ''' BorderColor, BorderStyle or BorderWidth, which the library's shapes do have.
    ''' </summary>
    Public Enum FillStyle
        Transparent = 0
        Solid = 1
    End Enum

    Public MustInherit Class Shape
        Private mFillColor As Color = Color.Transparent
        Friend Container As ShapeContainer
        Public Property Name As String
        Public Property Location As Point
        Public Property Size As Size
        Public Property FillStyle As FillStyle = FillStyle.Transparent

        Public Property FillColor As Color
            Get
                Return mFillColor
            End Get
            Set(value As Color)
                mFillColor = value
                If Container IsNot Nothing Then Container.Invalidate(New Rectangle(Location, Size + New Size(1, 1)))
            End Set
        End Property

        Friend MustOverride Sub Paint(g As Graphics)
    End Class

    Public Class OvalShape
        Inherits Shape

        Friend Overrides Sub Paint(g As Graphics)
            Dim r As New Rectangle(Location, Size)
            If FillStyle = FillStyle.Solid Then
                Using b As New SolidBrush(FillColor)
                    g.FillEllipse(b, r)
                End Using
            End If
            g.DrawEllipse(Pens.Black, r)
        End Sub
    End Class

    Public Class ShapeCollection
        Inherits System.Collections.ObjectModel.Collection(Of Shape)
        Private ReadOnly mOwner As ShapeContainer

        Friend Sub New(owner As ShapeContainer)
            mOwner = owner
        End Sub

        Public Sub AddRange(shapes As Shape())
            For Each s In shapes
                Add(s)
            Next
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As Shape)
            item.Container = mOwner
            MyBase.InsertItem(index, item)
            mOwner.Invalidate()
        End Sub
    End Class

    Public Class ShapeContainer
        Inherits Control

        Public ReadOnly Property Shapes As ShapeCollection

        Public Sub New()
            Shapes = New ShapeCollection(Me)
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            For Each s In Shapes
                s.Paint(e.Graphics)
            Next
        End Sub
    End Class

End Namespace
