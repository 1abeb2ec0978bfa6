Namespace Localization
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Class res
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
        Friend Sub New()
            MyBase.New
        End Sub
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("ICanZoomit.res", GetType(res).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Public Shared ReadOnly Property m1() As String
            Get
                Return ResourceManager.GetString("m1", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m10() As String
            Get
                Return ResourceManager.GetString("m10", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m100() As String
            Get
                Return ResourceManager.GetString("m100", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m101() As String
            Get
                Return ResourceManager.GetString("m101", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m102() As String
            Get
                Return ResourceManager.GetString("m102", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m103() As String
            Get
                Return ResourceManager.GetString("m103", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m104() As String
            Get
                Return ResourceManager.GetString("m104", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m105() As String
            Get
                Return ResourceManager.GetString("m105", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m106() As String
            Get
                Return ResourceManager.GetString("m106", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m107() As String
            Get
                Return ResourceManager.GetString("m107", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m108() As String
            Get
                Return ResourceManager.GetString("m108", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m109() As String
            Get
                Return ResourceManager.GetString("m109", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m11() As String
            Get
                Return ResourceManager.GetString("m11", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m110() As String
            Get
                Return ResourceManager.GetString("m110", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m111() As String
            Get
                Return ResourceManager.GetString("m111", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m112() As String
            Get
                Return ResourceManager.GetString("m112", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m113() As String
            Get
                Return ResourceManager.GetString("m113", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m114() As String
            Get
                Return ResourceManager.GetString("m114", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m115() As String
            Get
                Return ResourceManager.GetString("m115", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m116() As String
            Get
                Return ResourceManager.GetString("m116", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m117() As String
            Get
                Return ResourceManager.GetString("m117", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m118() As String
            Get
                Return ResourceManager.GetString("m118", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m119() As String
            Get
                Return ResourceManager.GetString("m119", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m12() As String
            Get
                Return ResourceManager.GetString("m12", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m120() As String
            Get
                Return ResourceManager.GetString("m120", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m121() As String
            Get
                Return ResourceManager.GetString("m121", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m122() As String
            Get
                Return ResourceManager.GetString("m122", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m123() As String
            Get
                Return ResourceManager.GetString("m123", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m124() As String
            Get
                Return ResourceManager.GetString("m124", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m125() As String
            Get
                Return ResourceManager.GetString("m125", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m126() As String
            Get
                Return ResourceManager.GetString("m126", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m127() As String
            Get
                Return ResourceManager.GetString("m127", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m128() As String
            Get
                Return ResourceManager.GetString("m128", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m128_2() As String
            Get
                Return ResourceManager.GetString("m128_2", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m129() As String
            Get
                Return ResourceManager.GetString("m129", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m13() As String
            Get
                Return ResourceManager.GetString("m13", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m130() As String
            Get
                Return ResourceManager.GetString("m130", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m131() As String
            Get
                Return ResourceManager.GetString("m131", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m132() As String
            Get
                Return ResourceManager.GetString("m132", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m133() As String
            Get
                Return ResourceManager.GetString("m133", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m134() As String
            Get
                Return ResourceManager.GetString("m134", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m135() As String
            Get
                Return ResourceManager.GetString("m135", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m136() As String
            Get
                Return ResourceManager.GetString("m136", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m137() As String
            Get
                Return ResourceManager.GetString("m137", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m138() As String
            Get
                Return ResourceManager.GetString("m138", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m139() As String
            Get
                Return ResourceManager.GetString("m139", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m14() As String
            Get
                Return ResourceManager.GetString("m14", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m140() As String
            Get
                Return ResourceManager.GetString("m140", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m141() As String
            Get
                Return ResourceManager.GetString("m141", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m142() As String
            Get
                Return ResourceManager.GetString("m142", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m143() As String
            Get
                Return ResourceManager.GetString("m143", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m144() As String
            Get
                Return ResourceManager.GetString("m144", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m145() As String
            Get
                Return ResourceManager.GetString("m145", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m146() As String
            Get
                Return ResourceManager.GetString("m146", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m147() As String
            Get
                Return ResourceManager.GetString("m147", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m148() As String
            Get
                Return ResourceManager.GetString("m148", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m149() As String
            Get
                Return ResourceManager.GetString("m149", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m15() As String
            Get
                Return ResourceManager.GetString("m15", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m150() As String
            Get
                Return ResourceManager.GetString("m150", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m151() As String
            Get
                Return ResourceManager.GetString("m151", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m152() As String
            Get
                Return ResourceManager.GetString("m152", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m153() As String
            Get
                Return ResourceManager.GetString("m153", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m154() As String
            Get
                Return ResourceManager.GetString("m154", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m155() As String
            Get
                Return ResourceManager.GetString("m155", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m156() As String
            Get
                Return ResourceManager.GetString("m156", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m157() As String
            Get
                Return ResourceManager.GetString("m157", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m158() As String
            Get
                Return ResourceManager.GetString("m158", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m159() As String
            Get
                Return ResourceManager.GetString("m159", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m16() As String
            Get
                Return ResourceManager.GetString("m16", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m160() As String
            Get
                Return ResourceManager.GetString("m160", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m161() As String
            Get
                Return ResourceManager.GetString("m161", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m162() As String
            Get
                Return ResourceManager.GetString("m162", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m163() As String
            Get
                Return ResourceManager.GetString("m163", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m164() As String
            Get
                Return ResourceManager.GetString("m164", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m165() As String
            Get
                Return ResourceManager.GetString("m165", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m166() As String
            Get
                Return ResourceManager.GetString("m166", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m167() As String
            Get
                Return ResourceManager.GetString("m167", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m168() As String
            Get
                Return ResourceManager.GetString("m168", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m169() As String
            Get
                Return ResourceManager.GetString("m169", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m17() As String
            Get
                Return ResourceManager.GetString("m17", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m170() As String
            Get
                Return ResourceManager.GetString("m170", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m171() As String
            Get
                Return ResourceManager.GetString("m171", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m172() As String
            Get
                Return ResourceManager.GetString("m172", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m173() As String
            Get
                Return ResourceManager.GetString("m173", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m174() As String
            Get
                Return ResourceManager.GetString("m174", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m175() As String
            Get
                Return ResourceManager.GetString("m175", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m176() As String
            Get
                Return ResourceManager.GetString("m176", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m177() As String
            Get
                Return ResourceManager.GetString("m177", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m178() As String
            Get
                Return ResourceManager.GetString("m178", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m179() As String
            Get
                Return ResourceManager.GetString("m179", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m18() As String
            Get
                Return ResourceManager.GetString("m18", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m180() As String
            Get
                Return ResourceManager.GetString("m180", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m181() As String
            Get
                Return ResourceManager.GetString("m181", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m182() As String
            Get
                Return ResourceManager.GetString("m182", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m183() As String
            Get
                Return ResourceManager.GetString("m183", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m184() As String
            Get
                Return ResourceManager.GetString("m184", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m185() As String
            Get
                Return ResourceManager.GetString("m185", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m186() As String
            Get
                Return ResourceManager.GetString("m186", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m187() As String
            Get
                Return ResourceManager.GetString("m187", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m188() As String
            Get
                Return ResourceManager.GetString("m188", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m189() As String
            Get
                Return ResourceManager.GetString("m189", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m19() As String
            Get
                Return ResourceManager.GetString("m19", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m190() As String
            Get
                Return ResourceManager.GetString("m190", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m191() As String
            Get
                Return ResourceManager.GetString("m191", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m192() As String
            Get
                Return ResourceManager.GetString("m192", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m193() As String
            Get
                Return ResourceManager.GetString("m193", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m194() As String
            Get
                Return ResourceManager.GetString("m194", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m195() As String
            Get
                Return ResourceManager.GetString("m195", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m196() As String
            Get
                Return ResourceManager.GetString("m196", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m197() As String
            Get
                Return ResourceManager.GetString("m197", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m198() As String
            Get
                Return ResourceManager.GetString("m198", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m199() As String
            Get
                Return ResourceManager.GetString("m199", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m2() As String
            Get
                Return ResourceManager.GetString("m2", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m20() As String
            Get
                Return ResourceManager.GetString("m20", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m200() As String
            Get
                Return ResourceManager.GetString("m200", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m201() As String
            Get
                Return ResourceManager.GetString("m201", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m202() As String
            Get
                Return ResourceManager.GetString("m202", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m203() As String
            Get
                Return ResourceManager.GetString("m203", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m204() As String
            Get
                Return ResourceManager.GetString("m204", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m205() As String
            Get
                Return ResourceManager.GetString("m205", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m206() As String
            Get
                Return ResourceManager.GetString("m206", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m207() As String
            Get
                Return ResourceManager.GetString("m207", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m208() As String
            Get
                Return ResourceManager.GetString("m208", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m209() As String
            Get
                Return ResourceManager.GetString("m209", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m21() As String
            Get
                Return ResourceManager.GetString("m21", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m210() As String
            Get
                Return ResourceManager.GetString("m210", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m211() As String
            Get
                Return ResourceManager.GetString("m211", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m212() As String
            Get
                Return ResourceManager.GetString("m212", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m213() As String
            Get
                Return ResourceManager.GetString("m213", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m214() As String
            Get
                Return ResourceManager.GetString("m214", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m215() As String
            Get
                Return ResourceManager.GetString("m215", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m216() As String
            Get
                Return ResourceManager.GetString("m216", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m217() As String
            Get
                Return ResourceManager.GetString("m217", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m218() As String
            Get
                Return ResourceManager.GetString("m218", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m219() As String
            Get
                Return ResourceManager.GetString("m219", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m22() As String
            Get
                Return ResourceManager.GetString("m22", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m220() As String
            Get
                Return ResourceManager.GetString("m220", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m221() As String
            Get
                Return ResourceManager.GetString("m221", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m222() As String
            Get
                Return ResourceManager.GetString("m222", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m23() As String
            Get
                Return ResourceManager.GetString("m23", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m24() As String
            Get
                Return ResourceManager.GetString("m24", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m25() As String
            Get
                Return ResourceManager.GetString("m25", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m26() As String
            Get
                Return ResourceManager.GetString("m26", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m27() As String
            Get
                Return ResourceManager.GetString("m27", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m28() As String
            Get
                Return ResourceManager.GetString("m28", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m29() As String
            Get
                Return ResourceManager.GetString("m29", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m3() As String
            Get
                Return ResourceManager.GetString("m3", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m30() As String
            Get
                Return ResourceManager.GetString("m30", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m31() As String
            Get
                Return ResourceManager.GetString("m31", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m32() As String
            Get
                Return ResourceManager.GetString("m32", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m33() As String
            Get
                Return ResourceManager.GetString("m33", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m34() As String
            Get
                Return ResourceManager.GetString("m34", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m35() As String
            Get
                Return ResourceManager.GetString("m35", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m36() As String
            Get
                Return ResourceManager.GetString("m36", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m37() As String
            Get
                Return ResourceManager.GetString("m37", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m38() As String
            Get
                Return ResourceManager.GetString("m38", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m39() As String
            Get
                Return ResourceManager.GetString("m39", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m4() As String
            Get
                Return ResourceManager.GetString("m4", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m40() As String
            Get
                Return ResourceManager.GetString("m40", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m42() As String
            Get
                Return ResourceManager.GetString("m42", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m43() As String
            Get
                Return ResourceManager.GetString("m43", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m44() As String
            Get
                Return ResourceManager.GetString("m44", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m45() As String
            Get
                Return ResourceManager.GetString("m45", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m46() As String
            Get
                Return ResourceManager.GetString("m46", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m47() As String
            Get
                Return ResourceManager.GetString("m47", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m48() As String
            Get
                Return ResourceManager.GetString("m48", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m49() As String
            Get
                Return ResourceManager.GetString("m49", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m5() As String
            Get
                Return ResourceManager.GetString("m5", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m50() As String
            Get
                Return ResourceManager.GetString("m50", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m52() As String
            Get
                Return ResourceManager.GetString("m52", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m53() As String
            Get
                Return ResourceManager.GetString("m53", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m54() As String
            Get
                Return ResourceManager.GetString("m54", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m55() As String
            Get
                Return ResourceManager.GetString("m55", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m56() As String
            Get
                Return ResourceManager.GetString("m56", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m57() As String
            Get
                Return ResourceManager.GetString("m57", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m58() As String
            Get
                Return ResourceManager.GetString("m58", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m59() As String
            Get
                Return ResourceManager.GetString("m59", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m6() As String
            Get
                Return ResourceManager.GetString("m6", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m60() As String
            Get
                Return ResourceManager.GetString("m60", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m61() As String
            Get
                Return ResourceManager.GetString("m61", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m62() As String
            Get
                Return ResourceManager.GetString("m62", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m63() As String
            Get
                Return ResourceManager.GetString("m63", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m64() As String
            Get
                Return ResourceManager.GetString("m64", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m65() As String
            Get
                Return ResourceManager.GetString("m65", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m66() As String
            Get
                Return ResourceManager.GetString("m66", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m67() As String
            Get
                Return ResourceManager.GetString("m67", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m68() As String
            Get
                Return ResourceManager.GetString("m68", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m69() As String
            Get
                Return ResourceManager.GetString("m69", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m7() As String
            Get
                Return ResourceManager.GetString("m7", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m71() As String
            Get
                Return ResourceManager.GetString("m71", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m72() As String
            Get
                Return ResourceManager.GetString("m72", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m73() As String
            Get
                Return ResourceManager.GetString("m73", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m74() As String
            Get
                Return ResourceManager.GetString("m74", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m75() As String
            Get
                Return ResourceManager.GetString("m75", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m76() As String
            Get
                Return ResourceManager.GetString("m76", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m77() As String
            Get
                Return ResourceManager.GetString("m77", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m78() As String
            Get
                Return ResourceManager.GetString("m78", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m79() As String
            Get
                Return ResourceManager.GetString("m79", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m8() As String
            Get
                Return ResourceManager.GetString("m8", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m80() As String
            Get
                Return ResourceManager.GetString("m80", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m81() As String
            Get
                Return ResourceManager.GetString("m81", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m82() As String
            Get
                Return ResourceManager.GetString("m82", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m83() As String
            Get
                Return ResourceManager.GetString("m83", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m84() As String
            Get
                Return ResourceManager.GetString("m84", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m85() As String
            Get
                Return ResourceManager.GetString("m85", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m86() As String
            Get
                Return ResourceManager.GetString("m86", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m87() As String
            Get
                Return ResourceManager.GetString("m87", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m88() As String
            Get
                Return ResourceManager.GetString("m88", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m89() As String
            Get
                Return ResourceManager.GetString("m89", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m9() As String
            Get
                Return ResourceManager.GetString("m9", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m91() As String
            Get
                Return ResourceManager.GetString("m91", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m92() As String
            Get
                Return ResourceManager.GetString("m92", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m93() As String
            Get
                Return ResourceManager.GetString("m93", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m94() As String
            Get
                Return ResourceManager.GetString("m94", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m95() As String
            Get
                Return ResourceManager.GetString("m95", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m96() As String
            Get
                Return ResourceManager.GetString("m96", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m97() As String
            Get
                Return ResourceManager.GetString("m97", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m98() As String
            Get
                Return ResourceManager.GetString("m98", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property m99() As String
            Get
                Return ResourceManager.GetString("m99", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
