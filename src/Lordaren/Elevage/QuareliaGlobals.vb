Imports Lordaren.Facturation
Namespace Global.Lordaren.Elevage
''' <summary>
''' Module members are shared, so callers read these values without creating an instance.
''' </summary>
Public Module QuareliaGlobals

    ''' <summary>
    ''' Being ReadOnly rather than Const, these values are read at run time instead of being copied
    ''' into calling assemblies.
    ''' </summary>
    Public ReadOnly ServiceElevageQuarelia As String = "CRAEL"

    Public ReadOnly EvteLor As String = "ALSVO"

    Public ReadOnly DorbeTec As String = "GDSAL"

End Module
End Namespace
