/*
 * Holds the settings for authenticating to Google: the credential type, an inline JSON credential
 * and a JSON credential file path. JsonPropertyName fixes the serialized keys, so Type is stored
 * as "CredentialType" whatever the property is called.
 */
namespace Meta.Databases.Google;

public class GoogleCredentialConnInfo : Util.Json.IToReport
{
	#region properties

	[System.Text.Json.Serialization.JsonPropertyName("CredentialType")]
	[System.ComponentModel.DataAnnotations.Display(Name = "Credential type")]
	public GoogleCredentialType Type { get; set; }

	[Util.Json.Attributes.ToReport(false)]
	[System.Text.Json.Serialization.JsonPropertyName("JsonCredential")]
	[System.ComponentModel.DataAnnotations.Display(Name = "JSON credential", Description = "JSON with the credentials for connecting.")]
	public string Json { get; set; }

	[System.Text.Json.Serialization.JsonPropertyName("JsonCredentialFile")]
	[System.ComponentModel.DataAnnotations.Display(Name = "JSON credential file", Description = "JSON file with the credentials for connecting.")]
	public string JsonFile { get; set; }
	#endregion
}
