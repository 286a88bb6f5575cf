' Stand-in for Newtonsoft.Json.Schema, which this project does not use (AGPL or paid).
' It holds only what clsJson.vb calls and hands the validation on to the NJsonSchema package.
Imports System.Runtime.CompilerServices
Imports Newtonsoft.Json.Linq

Namespace Newtonsoft.Json.Schema
    Public Class JSchema
        Friend Schema As NJsonSchema.JsonSchema

        Public Shared Function Parse(json As String) As JSchema
            Return New JSchema With {.Schema = NJsonSchema.JsonSchema.FromJsonAsync(json).GetAwaiter().GetResult()}
        End Function
    End Class

    Public Class ValidationError
        Public Property Message As String
    End Class

    Public Module SchemaExtensions
        ''' <summary>Validates source against schema; errors receives every violation found.</summary>
        <Extension>
        Public Function IsValid(source As JToken, schema As JSchema, ByRef errors As IList(Of ValidationError)) As Boolean
            errors = schema.Schema.Validate(source).Select(Function(e) New ValidationError With {.Message = e.ToString()}).ToList()
            Return errors.Count = 0
        End Function
    End Module
End Namespace
