namespace Util.Interfaces;

/// <summary>
/// Validates a <see cref="System.Object"/>.
/// </summary>
public interface IValidate
{
    /// <summary>
    /// Uses <see cref="System.ComponentModel.DataAnnotations"/> to validate the object.
    /// </summary>
    /// <returns><see cref="System.String"/></returns>
    string Validate();
}
