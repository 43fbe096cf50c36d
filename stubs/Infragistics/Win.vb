' Stand-in for the Infragistics WinForms controls, built on WinForms: only the members the program calls.
' Infragistics.Win: the shared enums and the Appearance object.
Imports System.Windows.Forms

Namespace Infragistics.Win

    Public Enum DefaultableBoolean
        [Default]
        [True]
        [False]
    End Enum

    Public Enum EmbeddableElementDisplayStyle
        [Default]
    End Enum

    Public Enum HAlign
        [Default]
        Left
        Center
        Right
    End Enum

    Public Enum VAlign
        [Default]
        Top
        Middle
        Bottom
    End Enum

    Public Enum TextPlacement
        Near
        Far
    End Enum

    ''' <summary>Font settings of an Appearance.</summary>
    Public Class FontData
        Public Property Bold As DefaultableBoolean
    End Class

    ''' <summary>Image and text alignment of a tool or a grid header.</summary>
    Public Class Appearance
        Private m_TextVAlign As VAlign

        Public Property Image As Object
        Public Property ImageHAlign As HAlign
        Public Property ImageVAlign As VAlign
        Public Property TextHAlign As HAlign
        Public ReadOnly Property FontData As New FontData

        Public Property TextHAlignAsString As String
            Get
                Return TextHAlign.ToString()
            End Get
            Set(ByVal value As String)
                TextHAlign = [Enum].Parse(GetType(HAlign), value, True)
            End Set
        End Property

        Public Property TextVAlignAsString As String
            Get
                Return m_TextVAlign.ToString()
            End Get
            Set(ByVal value As String)
                m_TextVAlign = [Enum].Parse(GetType(VAlign), value, True)
            End Set
        End Property

        ''' <summary>The horizontal alignment as a WinForms cell alignment (middle row).</summary>
        Friend Function ToContentAlignment(ByVal eDefault As DataGridViewContentAlignment) As DataGridViewContentAlignment
            Select Case TextHAlign
                Case HAlign.Left : Return DataGridViewContentAlignment.MiddleLeft
                Case HAlign.Center : Return DataGridViewContentAlignment.MiddleCenter
                Case HAlign.Right : Return DataGridViewContentAlignment.MiddleRight
            End Select
            Return eDefault
        End Function
    End Class

End Namespace
