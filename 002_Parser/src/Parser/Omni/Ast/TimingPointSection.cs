/*
 * Node for one trigger timing point section. It holds an opening TimingPoint, a TpsBody of
 * handlers and statements, a closing EndTimingPoint and an optional DeclareSection. All four are
 * optional children, and each is parented by its init setter.
 */
using Parser.Base;
using Parser.Base.Binding;
namespace Parser.Omni.Ast;


public class TimingPointSection : AstNode
{
    private TimingPoint? timingPoint;
    private TpsBody? tpsBody;
    /// <summary>
    /// The closing point is a second TimingPoint instance. Nothing here checks its Type against the
    /// opening one.
    /// </summary>
    private TimingPoint? endTimingPoint;
    private DeclareSection? declareSection;

    public TimingPointSection(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public TimingPoint? TimingPoint { get => timingPoint;
        init
        {
            this.timingPoint = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    public TpsBody? TpsBody { get => tpsBody;
        init
        {
            this.tpsBody = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    public TimingPoint? EndTimingPoint { get => endTimingPoint;
        init
        {
            this.endTimingPoint = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    public DeclareSection? DeclareSection { get => declareSection;
        init
        {
            this.declareSection = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => "TimingPointSection";

    /// <summary>
    /// The visit order is TimingPoint, TpsBody, EndTimingPoint and only then DeclareSection. A
    /// visitor therefore meets the declarations after the body, so one that needs declarations
    /// first must handle DeclareSection itself.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.TimingPoint != null)
        {
            visitor.Visit(this.TimingPoint);
        }
        if (this.TpsBody != null)
        {
            visitor.Visit(this.TpsBody);
        }
        if (this.EndTimingPoint != null)
        {
            visitor.Visit(this.EndTimingPoint);
        }
        if (this.DeclareSection != null)
        {
            visitor.Visit(this.DeclareSection);
        }
        base.AcceptChildren(ref visitor);
    }
}
