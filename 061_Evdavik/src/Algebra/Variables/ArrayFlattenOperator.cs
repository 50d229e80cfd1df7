/*
 * Stack operator that replaces the multidimensional array on top of the operand stack with a
 * one-dimensional copy of the same element type.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq.Expressions;


using Evdavik.Compiler;
using Evdavik.Algebra;
namespace Evdavik.Algebra.Variables {
	/// <summary>
	/// converts a multidimensional Array to a onedimensional Array
	/// </summary>
    public class ArrayFlattenOperator: ExOperator {
		#region Constructors
		public ArrayFlattenOperator():base() {}
		#endregion
		#region methods to overwrite
		public override void Execute(OpStack operands) {
			object obj=operands.Pop();
			Type t=obj.GetType();
			// Anything that is not an array throws, and so does an array that is already
			// one-dimensional.
			if(!t.IsArray || t.GetArrayRank()==1)
				throw new InvalidOperationException();
			Array a=(Array)obj;
			int length=1;
			// The new length is the product of all dimension lengths, so a 2×3 array gives 6.
			for(int i=0;i<a.Rank;i++) {
				length *= a.GetLength(i);
			}
			Array b=Array.CreateInstance(t.GetElementType(),length);
			int j=0;
			// Enumeration runs in row-major order with the last index fastest, so a[0,0], a[0,1],
			// a[0,2] and a[1,0] fill positions 0 to 3.
			foreach(object o in a) {
				b.SetValue(o, j++);
			}
			operands.Push(b);
		}
	    public override void ToExpression(OpStack operands) {
			throw new NotImplementedException();
			
		}
		public override StackUse StackUse() {
			// Takes one value from the stack and leaves one.
			return new StackUse(1,1);
		}

		public override void Dependencies(Stack<ExOperator>  operands,DependencyList dependsfrom) {
			operands.Pop().Dependencies(operands,dependsfrom);			
		}
		#endregion
		#region compile for users : deprecated
		public override string ToCodeString(Evdavik.Compiler.CodeGeneratorArguments args) {
			throw new NotImplementedException();
		}

		#endregion
    }
}
