' Enumerations for HTTP schemes, with URL prefixes in Description attributes, and for request
' verbs.
Imports System.ComponentModel

Namespace Outputs

    Public Enum HttpProtocolEnum

        <Description("http://")>
        Http

        <Description("https://")>
        Https

    End Enum

    Public Enum HttpRequestTypeEnum

        [Get]
        Post

    End Enum

End Namespace
