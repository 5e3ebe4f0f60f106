Namespace pRoMiSeLanguage

    Public Class Language_Data
        Public Lang As String
    End Class

    ''' <summary>
    ''' Reads the texts of the pages from a language file such as Resources\Language02.xml:
    ''' &lt;Text FeatureID="" GroupID="" ItemID="" LangID=""&gt;text&lt;/Text&gt; elements.
    ''' </summary>
    Public Class pRoMiSeLanguage

        ''' <summary>The texts of one feature's group in one language, by ItemID; itemID -1 gives every item of the group.</summary>
        Public Shared Function ListLangInfo(ByVal featureID As Integer, ByVal groupID As Integer, ByVal itemID As Integer, ByVal langID As Integer, ByVal xmlPath As String) As List(Of Language_Data)
            Dim texts As XDocument
            Using file As IO.Stream = IO.File.OpenRead(xmlPath)
                texts = XDocument.Load(file)
            End Using
            Return (From text In texts.Root.Elements("Text")
                    Where CInt(text.@FeatureID) = featureID AndAlso CInt(text.@GroupID) = groupID AndAlso CInt(text.@LangID) = langID AndAlso (itemID = -1 OrElse CInt(text.@ItemID) = itemID)
                    Order By CInt(text.@ItemID)
                    Select New Language_Data With {.Lang = text.Value}).ToList()
        End Function

    End Class

End Namespace
