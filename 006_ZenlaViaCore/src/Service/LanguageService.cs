/*
 * Holds a lazily created, replaceable singleton instance of a BaseService subclass that declares
 * nothing else.
 */
namespace ZenlaVia.Core.Service
{
	/// <summary>
	/// 多语言
	/// </summary>
	public class LanguageService : BaseService
	{
		private static LanguageService instance;

		public static LanguageService Instance
		{
			get
			{
				if (instance == null)
					instance = new LanguageService();
				return instance;
			}
			set { instance = value; }
		}
	}
}
