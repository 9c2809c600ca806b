''' <summary>
''' Holds Windows Installer product codes as string constants, one per recognized application, in a
''' standard set and a "_360" set. The form's installed-product check compares against the same
''' values, written there as literals.
''' </summary>
Public Module VariablesGenerales
    Public Const PRODUCT_CODE_CONTASOL As String = "{85C468DA-F5E3-46A5-9B33-115FE49F0317}"
    Public Const PRODUCT_CODE_ESTIMASOL As String = "{FA4C7995-2BC8-4373-AF61-2C9B63A6014C}"
    Public Const PRODUCT_CODE_FACTUSOL As String = "{1D100E38-FA60-4729-9F7D-4F1F5644DC9D}"
    Public Const PRODUCT_CODE_GESTORSOL As String = "{F896F095-A4C0-48B1-8CBE-9ABA68C32679}"
    Public Const PRODUCT_CODE_NOMINASOL As String = "{CBF8DDA1-5456-4B76-9BA9-CCC346A3C6D8}"
    Public Const PRODUCT_CODE_TICTACFICHAJE As String = "{8AC66134-683D-4BC8-8764-7D7230DE28EE}"
    Public Const PRODUCT_CODE_TPVSOL As String = "{91B5CD52-3C44-45AD-99E9-BA2DCD763FAD}"


    ''' <summary>
    ''' The "_360" codes belong to the edition chosen when the installer's file name contains "360",
    ''' that is, when V_Es360 is 1.
    ''' </summary>
    Public Const PRODUCT_CODE_CONTASOL_360 As String = "{62DCB543-B52B-431B-A363-59F486F81365}"
    Public Const PRODUCT_CODE_ESTIMASOL_360 As String = "{315564BC-0DAC-46C9-901D-769097CD0F6B}"
    Public Const PRODUCT_CODE_FACTUSOL_360 As String = "{7A227804-FC37-4D1F-9AB1-297F4EA6D2A2}"
    Public Const PRODUCT_CODE_GESTORSOL_360 As String = "{008A4C1F-A8FB-47E2-8DEA-8EA01DA3D9A2}"
    Public Const PRODUCT_CODE_NOMINASOL_360 As String = "{F1A6D7D2-8FCB-4928-8B67-61F1583C1BF9}"
    Public Const PRODUCT_CODE_TICTACFICHAJE_360 As String = "{51A41318-05AB-47E5-BB35-A5C99F0CA712}"
    Public Const PRODUCT_CODE_TPVSOL_360 As String = "{F253972E-B01D-43ED-B18A-02BA37EDAF5E}"
End Module
