// Stand-in for the ArcObjects API (ESRI.ArcGIS.ADF.BaseClasses). The parts import this namespace but use none
// of its classes; the one base class here keeps the namespace present in the stand-in assembly.
namespace ESRI.ArcGIS.ADF.BaseClasses
{
    public abstract partial class BaseCommand : ESRI.ArcGIS.SystemUI.ICommand
    {
        public virtual int Bitmap { get { return 0; } }
        public virtual string Caption { get; protected set; }
        public virtual string Category { get; protected set; }
        public virtual bool Checked { get { return false; } }
        public virtual bool Enabled { get { return true; } }
        public virtual int HelpContextID { get { return 0; } }
        public virtual string HelpFile { get { return null; } }
        public virtual string Message { get; protected set; }
        public virtual string Name { get; protected set; }
        public abstract void OnClick();
        public abstract void OnCreate(object hook);
        public virtual string Tooltip { get; protected set; }
    }
}
