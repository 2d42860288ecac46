''' <summary>
''' Descriptor object kinds (OggettoDescrittoreClass.tipo) the comparison skips: text (6, exported as ASCII) and the
''' value the ECU computes itself (10, the response value the exports write last).
''' </summary>
Public Enum TipoOggetto
    text = 6
    autovalue = 10
End Enum
