/*
 * Supplies the smart-tag panel for a CommandButton in the Windows Forms designer. Each property
 * reads straight from the control and writes back through SetPropertyValue under its own name.
 * GetSortedActionItems lists those properties by the same names, so a name in that list and a
 * property here must match exactly. Setting Title also renames the control to "cb" plus the
 * FixControlName result for the title, then calls RefreshComponent.
 */
namespace Teldelix.UI.Design
{
    using System.ComponentModel;
    using System.ComponentModel.Design;
    using System.Windows.Forms;

    /// <summary>
    /// Visual Studio の Form-Designer 上で CommandButton のスマートタグに表示する
    /// プロパティ一覧を提供します。
    /// </summary>
    public class CommandButtonActionList : ControlActionList
    {
        #region Constructor

        /// <summary>
        /// Designer 属性コンポーネントとの関連性を設定します
        /// </summary>
        public CommandButtonActionList (IComponent component)
            : base (component)
        {
        }

        #endregion

        #region プロパティ

        /// <summary>
        /// CommandButton.Title への 代入/取得を行います。
        /// 代入時には Title から Control.Name も "cb" + Title の形で設定する
        /// </summary>
        public string Title
        {
            // The cast throws InvalidCastException if this list is attached to a control that is
            // not a CommandButton.
            get { return ((CommandButton) this.Control).Title; }
            set
            {
                SetPropertyValue ("Title", value);		     // リスト中にある get/set 名を記述する
                string control_name=CommandButtonActionList.FixControlName (value);
                // Name is written after Title, so any Name typed in the panel earlier is replaced
                // by the one derived from the title.
                SetPropertyValue ("Name", "cb"+control_name);
                this.RefreshComponent ();
            }
        }


        public string Description
        {
            get
            {
                // A null Description is shown as an empty string in the panel.
                return ( ((CommandButton) this.Control).Description ?? "");
            }
            set { SetPropertyValue ("Description", value); }
        }


        /// <summary>
        /// Control.Name への 代入/取得を行います。
        /// </summary>
        public string Name
        {
            get { return this.Control.Name; }
            set { SetPropertyValue ("Name", value); }
        }


        public int Width
        {
            get { return this.Control.Width; }
            set { SetPropertyValue ("Width", value); }
        }


        public int Height
        {
            get { return this.Control.Height; }
            set { SetPropertyValue ("Height", value); }
        }

        public AnchorStyles Anchor
        {
            get { return this.Control.Anchor; }
            set { SetPropertyValue ("Anchor", value); }
        }

        #endregion

        #region メソッド

        /// <summary>
        /// スマートタグに表示する DesignerActionItemCollection を返します
        /// </summary>
        public override DesignerActionItemCollection GetSortedActionItems ()
        {
            // The order of the Add calls is the order the items appear in the smart tag, and each
            // first argument must name a public property of this class.
            DesignerActionItemCollection list_pad=new DesignerActionItemCollection ();
            list_pad.Add (new DesignerActionPropertyItem ("Title", "Title"));
            list_pad.Add (new DesignerActionPropertyItem ("Description", "Description"));
            list_pad.Add (new DesignerActionPropertyItem ("Name", "Name"));
            list_pad.Add (new DesignerActionPropertyItem ("Width", "Width"));
            list_pad.Add (new DesignerActionPropertyItem ("Height", "Height"));
            list_pad.Add (new DesignerActionPropertyItem ("Anchor", "Anchor"));
            return list_pad;
        }

        #endregion
    }
}
