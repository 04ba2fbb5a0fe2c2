/*
 * Block that exposes its DocumentElements through a BlockCollection created once in the
 * constructor.
 */
namespace Telerik.WinForms.Documents.Model
{
public abstract class BlockContainerBase : Block, IBlockContainer
{
  public BlockContainerBase()
  {
    Blocks = new BlockCollection(DocumentElements);
  }

  public BlockCollection Blocks { get; private set; }
}
}
