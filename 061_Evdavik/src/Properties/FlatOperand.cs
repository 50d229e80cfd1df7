/*
 * Holds a named operand with a sign that starts as '+'; Reverse turns '-' into '+' and any other
 * sign into '-'.
 */
namespace Evdavik.Properties
{
    [System.Diagnostics.DebuggerDisplay("FlatOperand {op}{name}")]
    public sealed class FlatOperand
    {
        public readonly string name;

        public char op { get; private set; }

        public FlatOperand()
        {
            op = '+';
        }

        public FlatOperand(string name)
        {
            op = '+';
            this.name = name;
        }
        public void Reverse() { this.op = (this.op == '-') ? '+' : '-'; }
    }

}
