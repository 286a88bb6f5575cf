' Loads and saves a JSON array of bulletin-board records. Reading parses the file text, checks it
' against a fixed schema held in a shared field, and only then deserializes it into a list of
' bbsInfo. A schema failure throws one exception carrying every validation message. Writing
' serializes the list as indented JSON. Property names match the schema keys one to one, so a
' field change must be made in both places.
Imports Newtonsoft.Json
Imports System.Linq
Imports Newtonsoft.Json.Linq
Imports System.IO
Imports Newtonsoft.Json.Schema

Public Class clsJson
    '一旦json書く範囲はBBS_infoだけにする
    ''' <summary>
    ''' BBS_infoのスキーマクラス
    ''' </summary>
    Public Class bbsInfo
        ''' <summary>
        ''' The top level must be an array, and every item needs all six keys and no others. The two
        ''' counts must be integers, while the strings may be null, so a missing status key fails
        ''' here even though plain deserialization would accept it.
        ''' </summary>
        Private Shared ReadOnly JsonSchema As JSchema = JSchema.Parse("{
                'type': 'array',
                'items': {
                    'type': 'object',
                    'properties': {
                        'webUrl': {'type': ['string', 'null']},
                        'bbsName': {'type': ['string', 'null']},
                        'fileName': {'type': ['string', 'null']},
                        'numberOfPosts': {'type': 'integer'},
                        'numberOfPostsAdd': {'type': 'integer'},
                        'status': {'type': ['string', 'null']}
                    },
                    'required': ['webUrl', 'bbsName', 'fileName', 'numberOfPosts', 'numberOfPostsAdd', 'status'],
                    'additionalProperties': false
                }
            }")

        <JsonProperty("webUrl")>
        Public Property webUrl As String
        <JsonProperty("bbsName")>
        Public Property bbsName As String
        <JsonProperty("fileName")>
        Public Property fileName As String
        <JsonProperty("numberOfPosts")>
        Public Property numberOfPosts As Integer
        <JsonProperty("numberOfPostsAdd")>
        Public Property numberOfPostsAdd As Integer
        <JsonProperty("status")>
        Public Property status As String

        ''' <summary>
        ''' JSONファイルを読み込み、BBS_informationのリストを返します。
        ''' </summary>
        ''' <param name="filePath">読み込むJSONファイルのフルパス。</param>
        ''' <returns>bbsInfoクラスのリスト。</returns>
        ''' <exception cref="Newtonsoft.Json.JsonException">JSONの形式が不正な場合にスローされます。</exception>
        Public Shared Function ReadJson(ByVal filePath As String) As List(Of clsJson.bbsInfo)
            Dim jsonContent As String = File.ReadAllText(filePath)
            ' Malformed text throws while parsing, before the schema check runs.
            Dim jsonToken As JToken = JToken.Parse(jsonContent)

            Dim validationErrors As IList(Of ValidationError) = Nothing
            ' IsValid collects every error rather than stopping at the first.
            Dim isValid As Boolean = jsonToken.IsValid(JsonSchema, validationErrors)

            If Not isValid Then
                Dim errorDetails As String = String.Join(System.Environment.NewLine, validationErrors.Select(Function(e) e.Message))
                Throw New JsonException("JSONデータの形式が不正です。エラー詳細: " & System.Environment.NewLine & errorDetails)
            End If

            ' The raw text is deserialized again; an empty array yields an empty list.
            Return JsonConvert.DeserializeObject(Of List(Of clsJson.bbsInfo))(jsonContent)
        End Function
    End Class

    ''' <summary>
    ''' JSONファイルの操作を行うクラス
    ''' </summary>
    Public Class JsonFileManager
        ''' <summary>
        ''' リストをJSONファイルに書き込みます。
        ''' </summary>
        ''' <param name="filePath">書き込むJSONファイルのフルパス。</param>
        ''' <param name="bbsList">書き込むbbsInfoクラスのリスト。</param>
        Public Shared Sub WriteJson(ByVal filePath As String, ByVal bbsList As List(Of clsJson.bbsInfo))
            ' JsonProperty names keep the written keys matching the schema, so ReadJson can read
            ' back a written list.
            Dim jsonContent As String = JsonConvert.SerializeObject(bbsList, Formatting.Indented)
            File.WriteAllText(filePath, jsonContent)
        End Sub
    End Class
End Class
