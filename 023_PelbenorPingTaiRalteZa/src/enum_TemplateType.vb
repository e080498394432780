''' <summary>The FPage of template rows: 0 the bill head, 1 the body (entry grid).</summary>
Public Enum enum_TemplateType
    Head = 0
    Body = 1
End Enum
