/*
 * Style sheet that also manages style classes: root classes and classes derived under a given
 * parent are added and removed separately.
 */
namespace Evdavik.Styles
{
  public interface IStyleClassCollection
    : IStyleSheet
  {
    void AddDerivedClass(IStyleClass newitem, IStyleClass parentitem);
    void AddRootClass(IStyleClass newitem);

    IStyleClass[] RootClasses { get; }

    void RemoveDerivedClass(IStyleClass newitem, IStyleClass parentitem);
    void RemoveRootClass(IStyleClass newitem);
  }
}
