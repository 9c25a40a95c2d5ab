// Stands in for the maker's Zaldaren.Media.Resources.Properties.Resources: only Loading, the
// picture shown while an image loads. The art is missing, so it is a blank placeholder.
using System.Drawing;

namespace Zaldaren.Media.Resources.Properties
{
    public static class Resources
    {
        private static Bitmap loading;

        public static Image Loading
        {
            get
            {
                if (loading == null)
                {
                    loading = new Bitmap(32, 32);
                }
                return loading;
            }
        }
    }
}
