/*
 * Sets up the audio plugin with index 3 and the name Audio, handling .mp3 and .wav files, with its
 * icon, a search prompt and an AudioPreview that plays the chosen file.
 */
using System;
using System.Collections.Generic;
using Zaldaren.Media.Data;


namespace Zaldaren.Media.Plugin
{
    public sealed class AudioPlugin : PluginBase, IAudioPlugin
    {
        public AudioPlugin()
        {
            Index = 3;
            Name = "Audio";
            var list = new List<String>();
            list.Add(".mp3");
            list.Add(".wav");
            SupportedExts = list;
            Icon = Properties.Resources.Icon;
            SearchString = "Find audio";
            PreviewZoom = new AudioPreview();
        }              
    }
}
