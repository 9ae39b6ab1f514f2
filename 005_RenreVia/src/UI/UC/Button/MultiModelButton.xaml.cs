/*
 * StatusImage depends on two inputs, ImageCode and Selected. Each setter stores through the base
 * first, then ChangeImage picks the usable or unusable image for the add-model or set-target code.
 */
using ZenlaVia.Core.Commons;

namespace RenreVia.UI.UC.Button
{
    /// <summary>
    /// 多模操作的图标按钮：ImageCode 为 "imp"（加入模型）或 "set"（设置目标目录），Selected 决定可用/不可用图片
    /// </summary>
    public partial class MultiModelButton : BaseUserControl
    {
        public MultiModelButton()
        {
            InitializeComponent();
        }

        public override string ImageCode
        {
            get { return imageCode; }
            set
            {
                base.ImageCode = value;
                ChangeImage();
            }
        }

        public override bool Selected
        {
            get { return base.Selected; }
            set
            {
                base.Selected = value;
                ChangeImage();
            }
        }

        /// <summary>
        /// Reads the protected fields directly. A code matching neither constant, null included,
        /// leaves StatusImage unchanged.
        /// </summary>
        private void ChangeImage()
        {
            if (ConstantDefine.多模_加入模型 == imageCode)
            {
                StatusImage = selected ? ResourceDefine.多模_加入模型_可用 : ResourceDefine.多模_加入模型_不可用;
            }
            else if (ConstantDefine.多模_设置模型 == imageCode)
            {
                StatusImage = selected ? ResourceDefine.多模_设置_可用 : ResourceDefine.多模_设置_不可用;
            }
        }
    }
}
