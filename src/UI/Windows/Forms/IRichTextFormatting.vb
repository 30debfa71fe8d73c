' Lets a rich text control expose which keys apply bold, italic and underline formatting.
Namespace UI.Windows.Forms
Public Interface IRichTextFormatting

    Property BoldKey() As System.Windows.Forms.Keys
    Property ItalicKey() As System.Windows.Forms.Keys
    Property UnderlineKey() As System.Windows.Forms.Keys

End Interface
End Namespace
