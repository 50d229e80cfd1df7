/*
 * Emits C# source for a per-class ResultBlob type that stores one simulation outcome per loop in
 * arrays: a stage ID, one numeric vector per result technique, and condition bits packed into
 * integers. The constructor fixes the order of techniques and conditions and stamps each position
 * into its Computation value. That same order decides the vector slots and bit positions in the
 * generated Save, SaveAborted and query methods. Element types are kept as small as the counts
 * allow, and every BeginBlock number is closed by the matching EndBlock.
 */
using Evdavik.Compiler;
using Evdavik.DropZone;
using System;
using System.Collections.Generic;
using System.CodeDom.Compiler;
using ICodeGenerator = Evdavik.Compiler.ICodeGenerator;
using System.Linq;

namespace Evdavik.Sim
{
  public class ResultBlobSection : CodeSection
  {
    public const string SectionName = "ResultBlob";
    readonly ResultTechnique[] m_blobFields;
    readonly ConditionTechnique[] m_cr;

    public ResultBlobSection(IEnumerable<ResultTechnique> rr, IEnumerable<ConditionTechnique> cr)
    {
      Name = SectionName;

      m_blobFields = rr.ToArray();
      m_cr = cr.ToArray();

      // Sets the value 16 and puts the position i into bits 16 and above, so i = 2 gives 0x20010;
      // conditions get the same scheme with their own positions.
      for (int i = 0; i < m_blobFields.Length; i++)
      {
        m_blobFields[i].Computation |= (ResultComputation)(16 | (i << 16));
      }

      for (int i = 0; i < m_cr.Length; i++)
      {
        m_cr[i].Computation |= (ResultComputation)(16 | (i << 16));
      }

    }

    public override void RegisterEnvironment(CodingParameter cp)
    {
      base.RegisterEnvironment(cp);
      // Adds the local Evdavik.Framework.dll to the assemblies that the generated code references.
      cp.env.referencedassemblies.Add(CodeEnvironment.LocalDll("Evdavik.Framework.dll"));
    }

    public override void CreateNestedCode(string ParentSection, IEnumerable<ICodeGenerator> generator, CodingParameter cp)
    {
    }

    string DataType(ResultRequest ri)
    {
      // Single precision yields a float array and anything else a double array; the generated
      // GetVector widens float back to double.
      if (!ri.Field.Results.HasFlag(ResultType.singleprecision))
      {
        return "double";
      }
      else
      {
        return "float";
      }
    }

    string DataType(ResultTechnique ri)
    {
      if (!ri.Field.Results.HasFlag(ResultType.singleprecision))
      {
        return "double";
      }
      else
      {
        return "float";
      }
    }
    string StageIDDataType
    {
      get
      {
        // Picks the narrowest type that holds IDCount, so 300 stages give ushort; the generated
        // code casts stage IDs through this type on both write and compare.
        if (IDType<Stage>.IDCount <= 255) return "byte";
        if (IDType<Stage>.IDCount <= 65535) return "ushort";
        return "int";
      }
    }

    IEnumerable<KeyValuePair<string, string>> ConditionDataType
    {
      get
      {
        // Up to 32 conditions fit one field, m_conditions, typed byte, ushort or int; beyond that,
        // int fields m_conditions0, m_conditions1 and so on hold 32 each, so 40 conditions give
        // (40+31)/32 = 2 fields.
        if (m_cr.Length <= 8) return new[] { new KeyValuePair<string,string>("byte", "m_conditions") };
        if (m_cr.Length <= 16) return new[] { new KeyValuePair<string, string>("ushort", "m_conditions") };
        if (m_cr.Length <= 32) return new[] { new KeyValuePair<string, string>("int", "m_conditions") };
        return Enumerable.Range(0, (m_cr.Length + 31) / 32).Select(x => new KeyValuePair<string, string>("int", string.Format("m_conditions{0}", x)));
      }
    }

    string HexLiteral(int mask)
    {
      // A mask with bit 31 set is negative and formats as two's-complement hex, and 0x80000000 on
      // its own is a uint literal, so the unchecked int cast keeps the emitted code compiling.
      if (mask < 0) return string.Format("unchecked((int)0x{0:X})", mask);
      return string.Format("0x{0:X}", mask);
    }
    
    public override void CreateNamespaceCode(IEnumerable<ICodeGenerator> generator, CodingParameter cp)
    {
      cp.BeginBlock(400, "public class ResultBlob" + cp.CurrentClass.classname + " : " + CodingParameter.TypeName<IResultBlob>());
      // stage vector
      cp.writer.WriteLine("public readonly " + StageIDDataType + "[] m_stage;");
      // blob vector
      cp.writer.WriteLine("public readonly System.Array[] m_vectors;");

      // matrix vector
      cp.writer.WriteLine("public readonly " + ConditionDataType.First().Key + "[][] m_cvectors;");

      // vector properties
      for (int i = 0; i < m_blobFields.Length; i++)
      {
        cp.writer.WriteLine("public readonly " + DataType(m_blobFields[i]) + "[] " + m_blobFields[i].MemberRequested.Name + ";");
      }
      // vector properties
      foreach (var x in ConditionDataType)
      {
        cp.writer.WriteLine("public readonly " + x.Key + "[] " + x.Value + ";");
      }


      cp.BeginBlock(401, "public ResultBlob" + cp.CurrentClass.classname + "(int loops)");
      cp.writer.WriteLine("m_stage = new " + StageIDDataType + "[loops];");
      // number vector
      cp.writer.WriteLine(string.Format("m_vectors = new System.Array[{0}];", (m_blobFields.Length)));
      for (int i = 0; i < m_blobFields.Length; i++)
      {
        cp.writer.WriteLine(string.Format("m_vectors[{0}] = {1} = new {2}[loops];", i, m_blobFields[i].MemberRequested.Name, DataType(m_blobFields[i])));
      }
      // matrix vector
      cp.writer.WriteLine(string.Format("m_cvectors = new {0}[{1}][];", ConditionDataType.First().Key, ((m_cr.Length - 1) / 32) + 1));
      int j = 0;
      foreach (var x in ConditionDataType)
      {
        // Each condition array is reachable both by its field name and through m_cvectors, which
        // share the same storage.
        cp.writer.WriteLine(string.Format("m_cvectors[{0}] = {1} = new {2}[loops];", j++, x.Value, x.Key));
      }

      cp.EndBlock(401);

      cp.BeginBlock(402, "public void Save(" + cp.CurrentClass.classname + " period, int loop, int stageID)");


      cp.writer.WriteLine("m_stage[loop] = (" + StageIDDataType + ")stageID;");
      for (int i = 0; i < m_blobFields.Length; i++)
      {
        var m = m_blobFields[i].MemberToCall;
        cp.writer.WriteLine(m_blobFields[i].MemberRequested.Name + "[loop] = period." + m.Name + (m.CallWithParenthesis ? "()" : "") + ";");
      }
      int b = 0;
      foreach (var x in ConditionDataType)
      {
        var condbits = new List<string>();
        // Block b takes conditions 32b to 32b+31, and condition i sets bit i&31, so condition 33
        // becomes 0x2 in m_conditions1.
        for (int i = 32 * b; i < m_cr.Length && i<32*(b+1); i++)
        {
          condbits.Add("(period._Condition_" + m_cr[i].Name + " ? " + HexLiteral(1 << (i&31)) + " :0)");
        }
        // With no conditions the expression is 0, so the cast still has an operand.
        cp.writer.WriteLine(x.Value + "[loop] = (" + x.Key + ")(" + (condbits.Count == 0 ? "0" : string.Join("|\n", condbits)) + ");");
        b++;
      }

      cp.EndBlock(402);

      cp.BeginBlock(403, "public void SaveAborted(int loop)");
      // An aborted loop gets the aborted stage index and each field's AbortedValue, formatted with
      // invariant culture so the emitted literals use a decimal point.
      cp.writer.WriteLine(string.Format("m_stage[loop] = {0};", StageID.aborted.Index));
      for (int i = 0; i < m_blobFields.Length; i++)
      {
        cp.writer.WriteLine(m_blobFields[i].MemberRequested.Name + "[loop] = " + m_blobFields[i].Field.AbortedValue.ToString(System.Globalization.NumberFormatInfo.InvariantInfo) + ";");
      }

      b = 0;
      foreach (var x in ConditionDataType)
      {
        var abort = 0;
        for (int i = 32 * b; i < m_cr.Length && i < 32 * (b + 1); i++)
        {
          // The aborted condition mask is computed here, at generation time, and emitted as one
          // constant per field.
          if (m_cr[i].Field.AbortedValue) abort |= 1 << (i & 31);
        }

        cp.writer.WriteLine(x.Value + "[loop] = (" + x.Key + ")" + HexLiteral(abort) + ";");
        b++;
      }

      cp.EndBlock(403);
      
      cp.BeginBlock(404, "public int[] GetStage()");
      // Widens the stored stage IDs into a new int array.
      cp.writer.WriteLine("return System.Array.ConvertAll(m_stage, x => (int)x);");
      cp.EndBlock(404);

      cp.BeginBlock(405, "public double[] GetVector(int index)");
      // A double vector is returned as the stored array itself; a float vector is copied into a
      // new double array.
      cp.writer.WriteLine("return m_vectors[index] as double[] ?? System.Array.ConvertAll((float[])m_vectors[index], x => (double)x);");
      cp.EndBlock(405);

      cp.BeginBlock(407, "public double CountTrueCondition(int index)");
      // An int shift count is masked to five bits, so index 33 gives bit 1 read from
      // m_cvectors[1], the same bit Save wrote.
      cp.writer.WriteLine("int mask = 1 << index;");
      if (m_cr.Length <= 32) cp.writer.WriteLine("var vector = m_conditions;");
      else cp.writer.WriteLine("int[] vector = m_cvectors[index / 32];");
      cp.writer.WriteLine("int count = 0;");
      cp.writer.WriteLine("for(int i=0;i<vector.Length;i++)");
      cp.writer.WriteLine("if ((vector[i] & mask)!=0) count++;");
      // Returns the share of loops where the condition is true; with zero loops this is 0/0, which
      // gives NaN.
      cp.writer.WriteLine("return (double)count / (double)vector.Length;");
      cp.EndBlock(407);
      cp.BeginBlock(417, "public IEnumerable<bool> GetCondition(int index)");
      cp.writer.WriteLine("int mask = 1 << index;");
      if (m_cr.Length <= 32) cp.writer.WriteLine("var vector = m_conditions;");
      else cp.writer.WriteLine("int[] vector = m_cvectors[index / 32];");
      cp.writer.WriteLine("for(int i=0;i<vector.Length;i++)");
      cp.writer.WriteLine("yield return (vector[i] & mask)!=0;");
      cp.EndBlock(417);

      cp.BeginBlock(408, "public double CountTrueCondition(int index, int stageToExclude)");
      cp.writer.WriteLine("int mask = 1 << index;");
      if (m_cr.Length <= 32) cp.writer.WriteLine("var vector = m_conditions;");
      else cp.writer.WriteLine("int[] vector = m_cvectors[index / 32];");
      cp.writer.WriteLine("int count = 0;");
      cp.writer.WriteLine("int stageCount = 0;");
      cp.writer.WriteLine(StageIDDataType + " stage = (" + StageIDDataType + ")stageToExclude;");
      cp.writer.WriteLine("for(int i=0;i<vector.Length;i++)");
      cp.BeginBlock(4081, "if (m_stage[i]!=stage)");
      cp.writer.WriteLine("stageCount++;");
      cp.writer.WriteLine("if ((vector[i] & mask)!=0) count++;");
      cp.EndBlock(4081);
      // The share counts only loops outside the excluded stage, and is NaN when every loop is
      // excluded.
      cp.writer.WriteLine("return (double)count / (double)stageCount;");
      cp.EndBlock(408);

      cp.BeginBlock(409, "public int StageCount(int stageID)");
      cp.writer.WriteLine("int count = 0;");
      cp.writer.WriteLine(StageIDDataType + " stage = (" + StageIDDataType + ")stageID;");
      cp.writer.WriteLine("for(int i=0;i<m_stage.Length;i++)");
      // Compares each stored ID against stageID after it is narrowed to the stage type.
      cp.writer.WriteLine("	if (m_stage[i]==stage) count++;");
      cp.writer.WriteLine("return count;");
      cp.EndBlock(409);

      cp.EndBlock(400);
    }
  }
}
