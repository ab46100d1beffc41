Namespace Passwordstate

    Public Module Common

        ''' <summary>
        ''' Returns the style block that pages write into their head: the site's font and colours
        ''' for body text and links.
        ''' </summary>
        Public Function ReturnCSSStyling() As String
            Return "<style type=""text/css"">" & Environment.NewLine &
                "    body { font-family: Verdana, Arial, sans-serif; font-size: 12px; color: #333333; background-color: #ffffff; }" & Environment.NewLine &
                "    a, a:visited { color: #1a5a96; }" & Environment.NewLine &
                "    a:hover { color: #0d3b66; }" & Environment.NewLine &
                "</style>"
        End Function

    End Module

End Namespace
