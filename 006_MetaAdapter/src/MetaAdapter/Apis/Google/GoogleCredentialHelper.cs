/*
 * Builds a Google credential from connection settings based on its type: inline JSON, a JSON file
 * path, or application default credentials. Any other type makes the switch expression throw.
 */
using Google.Apis.Auth.OAuth2;
using Meta.Databases.Google;

namespace MetaAdapter.Apis.Google;

public static class GoogleCredentialHelper
{
    public static GoogleCredential GetCredential(GoogleCredentialConnInfo info) =>
        info.Type switch
        {
            GoogleCredentialType.Json => GoogleCredential.FromJson(info.Json),
            GoogleCredentialType.JsonFile => GoogleCredential.FromFile(info.JsonFile),
            GoogleCredentialType.Application => GoogleCredential.GetApplicationDefault(),
        };
}
