/*
 * Keeps a hover flag from mouse enter and leave, and recomputes StatusImage whenever that flag or
 * ImageCode changes. Only "logout" and "link_bdipcloud" map to images; any other code leaves
 * StatusImage as it was.
 */
namespace RenreVia.UI.UC.Button
{
    /// <summary>
    /// 小图标按钮：图片由 ImageCode 决定，经过时换成 hover 图片
    /// </summary>
    public partial class AMetroButton : BaseUserControl
    {
        private bool hover = false;

        public AMetroButton()
        {
            InitializeComponent();
            MouseEnter += (sender, e) => { hover = true; ChangeImage(); };
            MouseLeave += (sender, e) => { hover = false; ChangeImage(); };
        }

        public override string ImageCode
        {
            get { return imageCode; }
            set
            {
                // The base setter runs first so that ChangeImage reads the new imageCode.
                base.ImageCode = value;
                ChangeImage();
            }
        }

        private void ChangeImage()
        {
            switch (imageCode)
            {
                case "logout":
                    StatusImage = hover ? ResourceDefine.图标_注销hover : ResourceDefine.图标_注销;
                    break;
                case "link_bdipcloud":
                    StatusImage = hover ? ResourceDefine.图标_进入平台_hover : ResourceDefine.图标_进入平台;
                    break;
            }
        }
    }
}
