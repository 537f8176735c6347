''' <summary>
''' Pairs a portfolio-simulation compare field with an ascending-order flag.
''' </summary>
<System.Runtime.InteropServices.Guid("212556F4-E14E-44DF-94D1-4E411165AAC6")> _
Public Structure typePortSimCompareField
    Dim nField As enuPortSimCompareField
    Dim bAscending As Boolean
End Structure
