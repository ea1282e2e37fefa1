Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Class RESStringResources

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        Friend Sub New()
            MyBase.New
        End Sub

        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("GaldeLio.MyriadRemote6.Server.RESStringResources", GetType(RESStringResources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        Friend Shared ReadOnly Property AreYouSureDisconnectUserPromptText() As String
            Get
                Return ResourceManager.GetString("AreYouSureDisconnectUserPromptText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DoNotUseStereoToolWithNoLicenseWarningText() As String
            Get
                Return ResourceManager.GetString("DoNotUseStereoToolWithNoLicenseWarningText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RESVTReplaceArgumentsPromptText() As String
            Get
                Return ResourceManager.GetString("RESVTReplaceArgumentsPromptText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WhatIsYourStereoToolLicenseKeyPromptText() As String
            Get
                Return ResourceManager.GetString("WhatIsYourStereoToolLicenseKeyPromptText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property StereoToolLicenseKeyMustStartWithText() As String
            Get
                Return ResourceManager.GetString("StereoToolLicenseKeyMustStartWithText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MustNowSelectStereoToolSettingsFileText() As String
            Get
                Return ResourceManager.GetString("MustNowSelectStereoToolSettingsFileText", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
