''' <summary>Paragraph alignment of RichTextBoxExt, with the values of PARAFORMAT.</summary>
Public Enum TextAlign As Integer
    Left = 1
    Right = 2
    Center = 3
    Justify = 4
End Enum

''' <summary>RichTextBox whose SelectionAlignment takes a TextAlign; Justify is shown left aligned.</summary>
Public Class RichTextBoxExt
    Inherits RichTextBox

    ''' <summary>
    ''' Shadows hides the base property only for code holding a RichTextBoxExt reference; through a
    ''' RichTextBox reference the HorizontalAlignment property runs instead.
    ''' </summary>
    Public Shadows Property SelectionAlignment() As TextAlign
        Get
            ' The base property has no justify value, so after setting Justify this getter returns
            ' Left, not Justify.
            Select Case MyBase.SelectionAlignment
                Case HorizontalAlignment.Right
                    Return TextAlign.Right
                Case HorizontalAlignment.Center
                    Return TextAlign.Center
                Case Else
                    Return TextAlign.Left
            End Select
        End Get
        Set(ByVal value As TextAlign)
            Select Case value
                Case TextAlign.Right
                    MyBase.SelectionAlignment = HorizontalAlignment.Right
                Case TextAlign.Center
                    MyBase.SelectionAlignment = HorizontalAlignment.Center
                ' Left, Justify and any other integer cast to TextAlign all land here.
                Case Else
                    MyBase.SelectionAlignment = HorizontalAlignment.Left
            End Select
        End Set
    End Property

End Class
