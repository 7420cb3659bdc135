using System;
using System.Collections.Generic;
using System.Collections;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Resources;

namespace Imaging.Framework
{
    /// <summary>
    /// Loads images, resources, and streams from the application's resource.
    /// </summary>
    public class ResourceLoader
    {
        /// <summary>
        /// Gets all images defined in the resource files of the application's executing assembly.
        /// </summary>
        /// <returns>A <see cref="System.Collections.IDictionary"/> object containing all images defined in the resource files of the application's executing assembly.</returns>
        public static IDictionary GetImages()
        {
            // Uses the entry assembly, not this library's own assembly; GetEntryAssembly can
            // return null when hosted from unmanaged code, and then the call below returns null.
            return GetImages(System.Reflection.Assembly.GetEntryAssembly());
        }

        /// <summary>
        /// Keyed by assembly full name, case-insensitive; each assembly is scanned once and the
        /// same dictionary is returned to every later caller.
        /// </summary>
        private static IDictionary _cache = new Hashtable(StringComparer.InvariantCultureIgnoreCase);
        /// <summary>
        /// Gets all images defined in the resource files of the assembly specified.
        /// </summary>
        /// <param name="a"><see cref="System.Reflection.Assembly"/> object representing the assembly to load resources from.</param>
        /// <returns>A <see cref="System.Collections.IDictionary"/> object containing all images defined in the resource files of the assembly specified.</returns>
        public static IDictionary GetImages(Assembly a)
        {
            // A null assembly yields null rather than an empty dictionary, so callers must check
            // for null.
            if (a == null) return null;
            IDictionary images = (IDictionary)_cache[a.FullName];
            // not created yet?
            if (images == null)
            {
                // populate images collection
                images = new Hashtable(StringComparer.InvariantCultureIgnoreCase);

                // get all resource files in assembly
                string[] resources = a.GetManifestResourceNames();
                // Names ending in "resources" are read as compiled resource files; every other
                // name is judged only by its image file extension.
                foreach (var rName in resources)
                {
                    // check if it is a resource file
                    if (rName.EndsWith("resources"))
                    {
                        // Any failure reading one resource file is swallowed, so an unreadable
                        // file just contributes no images and the scan goes on.
                        try
                        {
                            // open the file
                            ResourceReader r = new ResourceReader(a.GetManifestResourceStream(rName));
                            foreach (DictionaryEntry entry in r)
                            {
                                // look for entries that are images and insert them into the collection
                                if (entry.Value is Image)
                                {
                                    // Keys are the entry names inside the resource file, so the
                                    // same name in two files keeps whichever file is read last.
                                    images[entry.Key] = entry.Value;
                                }
                            }
                        }
                        catch { }
                    }
                    else
                    {
                        // look for embedded images and insert them into the collection
                        string lower = rName.ToLower();
                        if (lower.EndsWith(".bmp") || lower.EndsWith(".png") || lower.EndsWith(".gif")
                            || lower.EndsWith(".jpg") || lower.EndsWith(".jpeg") || lower.EndsWith(".emf") || lower.EndsWith(".wmf"))
                        {
                            // Not wrapped in try, so an embedded file with an image extension but
                            // undecodable content throws out of GetImages and nothing is cached
                            // for that assembly.
                            images[rName] = Image.FromStream(a.GetManifestResourceStream(rName));
                        }
                    }
                }

                // store in cache
                _cache[a.FullName] = images;
            }

            // done
            return images;
        }

        /// <summary>
        /// Gets an image from the executing assembly that maps to the key (image name) specified.
        /// </summary>
        /// <param name="name">The name of the image resource to retrieve.</param>
        /// <returns>The <see cref="System.Drawing.Image"/> object using this key as a name if this image was found, otherwise null.</returns>
        public static Image GetImage(string name)
        {
            // The entry assembly is searched first, so an image there hides one with the same name
            // in this library.
            Image img = GetImage(Assembly.GetEntryAssembly(), name);
            if (img == null)
            {
                img = GetImage(Assembly.GetExecutingAssembly(), name);
            }
            return img;
        }
        /// <summary>
        /// Gets an image from the assembly specified, using this key (image name) specified.
        /// </summary>
        /// <param name="a">The assembly to search for the image.</param>
        /// <param name="name">The name of the image resource to retrieve.</param>
        /// <returns>The <see cref="System.Drawing.Image"/> object using this key as a name if this image was found, otherwise null.</returns>
        public static Image GetImage(Assembly a, string name)
        {
            IDictionary images = GetImages(a);
            if (images == null) return null;
            // An exact case-insensitive key lookup is tried before the suffix scan below.
            Image img = images[name] as Image;
            if (img == null)
            {
                // Suffix match lets "open.png" find "MyApp.Images.open.png"; a null name throws
                // here.
                name = name.ToLower();
                foreach (string k in images.Keys)
                {
                    // Hashtable order is unspecified, so when several keys share the suffix, which
                    // one wins is not fixed.
                    if (k.ToLower().EndsWith(name))
                    {
                        img = images[k] as Image;
                        break;
                    }
                }
            }
            return img;
        }

        /// <summary>
        /// Gets a stream from the executing assembly that maps to the name specified.
        /// </summary>
        /// <param name="name">The name of the stream resource to retrieve.</param>
        /// <returns>The <see cref="System.IO.Stream"/> object using this key as a name if this stream was found, otherwise null.</returns>
        public static Stream GetStream(string name)
        {
            // Same order as GetImage: the entry assembly first, then the assembly holding this
            // code.
            Stream str = GetStream(Assembly.GetEntryAssembly(), name);
            if (str == null)
            {
                str = GetStream(Assembly.GetExecutingAssembly(), name);
            }
            return str;
        }
        /// <summary>
        /// Gets a stream from the assembly specified, using this key (stream name) specified.
        /// </summary>
        /// <param name="a">The assembly to search for the stream.</param>
        /// <param name="name">The name of the stream resource to retrieve.</param>
        /// <returns>The <see cref="System.IO.Stream"/> object using this key as a name if this stream was found, otherwise null.</returns>
        public static Stream GetStream(Assembly a, string name)
        {
            // Streams are not cached; every call scans the manifest names again and opens a new
            // stream, which the caller must dispose.
            if (a != null)
            {
                // get all resource files in assembly
                name = name.ToLower();
                string[] resources = a.GetManifestResourceNames();
                foreach (var rName in resources)
                {
                    // The first manifest name ending with the given name wins, e.g. "data.xml"
                    // matches "Root.Sub.data.xml".
                    if (rName.ToLower().EndsWith(name))
                    {
                        return a.GetManifestResourceStream(rName);
                    }
                }
            }

            // not found
            return null;
        }

        /// <summary>
        /// Converts a base-64 string to an Image
        /// </summary>
        /// <param name="data">Encoded image data.</param>
        /// <returns>An <see cref="Image"/> containing the encoded data.</returns>
        public static Image DecodeImage(string data)
        {
            // Throws FormatException when data is not valid base-64.
            byte[] bytes = Convert.FromBase64String(data);
            // The stream is left open because GDI+ images may keep reading it for as long as the
            // image lives; a memory stream holds no unmanaged resources.
            MemoryStream ms = new MemoryStream(bytes);
            return Image.FromStream(ms);
        }
    }
}
