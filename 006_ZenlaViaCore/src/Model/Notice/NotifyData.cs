/*
 * Title, content and upload percentage for one notification message.
 */
namespace ZenlaVia.Core.Model.Notice
{
    public class NotifyData
    {
        public string Title { get; set; }

        public string Content { get; set; }

        public double UploadPercent { get; set; }
    }
}
