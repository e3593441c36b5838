/*
 * Carries a single data capture setting as a plain field with get and set methods; it has no child
 * nodes, so a visitor finds nothing beneath it.
 */
using Parser.Base;
using Parser.Db2;

//Como indicación del modo de captura de datos. - Solo uso interno.
internal sealed class DataCaptureClause : AstNode
{
    public DataCaptureClause(TextRange textRange) : base(textRange)
    {

    }
    internal DataCaptureType GetCaptureType()
    {
        return this.captureType;
    }

    internal void SetCaptureType(DataCaptureType value)
    {
        captureType = value;
    }

    private DataCaptureType captureType;

    public override string NodeName => "SemanticDataCapture";
}
