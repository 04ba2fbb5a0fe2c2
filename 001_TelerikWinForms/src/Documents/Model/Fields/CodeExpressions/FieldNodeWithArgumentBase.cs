/*
 * Base for nodes that can carry one argument, namely the whole expression and each switch; the
 * parser attaches an argument to the current node only when it is of this type.
 */
using System.Collections.Generic;

namespace Telerik.WinForms.Documents.Model.Fields.CodeExpressions
{
    public abstract class FieldNodeWithArgumentBase : IFieldCodeExpressionNode
    {
        public IFieldArgumentNode FieldArgumentNode { get; set; }

        protected FieldNodeWithArgumentBase()
        {
        }

        #region IFieldCodeExpressionNode Members

        public abstract string GetCodeExpressionString();

        public abstract IEnumerable<Inline> GetCodeExpressionFragment();

        #endregion
    }

}
