Imports System.Reflection
Imports System.Resources

''' <summary>
''' Project naming constants shared by the other modules in this assembly.
''' </summary>
Friend Module modMain

    Friend Const PROJECT_NAME As String = "Brokerage Utility Library"
    Friend Const PROJECT_NAME_SHORT As String = "BrokerageUtility"
    Friend Const PROJECT_NAMESPACE As String = "VTBrokerageUtility70"
    ''' <summary>
    ''' Other modules build their METHOD_NAME constants from this value, so changing it changes
    ''' every method name written to the error log.
    ''' </summary>
    Friend Const NAMESPACE_NAME As String = PROJECT_NAMESPACE
    Friend Const PROJECT_ASSEMBLY_KEY As String = "V:\VB60\Dlls\BrokerageUtility.snk"

End Module
