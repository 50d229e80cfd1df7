/*
 * Creates statements of a stored type through its public parameterless constructor; the creation
 * arguments are ignored, and a type without such a constructor yields null.
 */
using System;

namespace Evdavik.Render
{
    public class StatementDefinition : IStatementCreator
    {
        private readonly Type type;

        public StatementDefinition(Type type)
        {
            this.type = type;
        }

        public RenderInfo CreateStatement(ParagraphCreationArguments args)
        {
            return (RenderInfo)type.GetConstructor(Type.EmptyTypes)?.Invoke(new object[0]);
        }

    }
}
