''' <summary>
''' Each member's value is an implicit integer counting from 0 in declaration order, so
''' reordering or inserting members changes existing values.
''' </summary>
Public Enum constExportTemplate
    EstrattoConto
    Certificazioni
    AttoNotorieta
    DipendentiTesserino
End Enum
