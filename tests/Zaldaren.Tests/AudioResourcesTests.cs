/*
 * Reads every public static string property of the audio Resources class by reflection, requires
 * exactly 220 of them and fails, naming the property, on any that returns null or empty.
 */
using System.Linq;
using System.Reflection;
using Xunit;
using Zaldaren.AudioResources.Properties;

namespace Zaldaren.Tests {
    public class AudioResourcesTests {
        [Fact]
        public void EveryStringIsInTheEmbeddedResources() {
            var props = typeof(Resources).GetProperties(BindingFlags.Public | BindingFlags.Static)
                .Where(p => p.PropertyType == typeof(string)).ToList();
            Assert.Equal(220, props.Count);
            foreach (var p in props) {
                Assert.False(string.IsNullOrEmpty((string)p.GetValue(null)), p.Name);
            }
        }
    }
}
