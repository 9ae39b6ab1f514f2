using System;
using System.Globalization;
using Obmevan.ForgeEngine.Dwf.Types.F2d.Common;

namespace DwfTypesExample
{
    /// <summary>
    /// Usage: DwfTypesExample "x,y x,y ..." "x,y x,y ..."  -- tells whether the first outline lies in the second.
    /// </summary>
    internal static class Program
    {
        private static int Main(string[] args)
        {
            if (args.Length != 2)
            {
                Console.Error.WriteLine("usage: DwfTypesExample \"x,y x,y ...\" \"x,y x,y ...\"");
                return 2;
            }
            Polygon2 outline = Parse(args[0]), path = Parse(args[1]);
            Console.WriteLine("bounds intersect: " + outline.Bounds.IntersectsWith(path.Bounds));
            Console.WriteLine("outline in path: " + outline.In(path));
            return 0;
        }

        private static Polygon2 Parse(string text)
        {
            var polygon = new Polygon2();
            foreach (string point in text.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries))
            {
                string[] xy = point.Split(',');
                polygon.OnPoint(double.Parse(xy[0], CultureInfo.InvariantCulture), double.Parse(xy[1], CultureInfo.InvariantCulture));
            }
            return polygon;
        }
    }
}
