/*
 * Holds a fixed set of absolute pack URIs, one for each image file in the Images folder of the
 * Common.Resources assembly, and exposes them through static read-only properties. Each private
 * static field builds its Uri once, from the shared folder prefix plus a file name, when the type
 * is first initialized. Each public property just returns its field, so every caller gets the same
 * Uri instance. Nothing writes the fields after initialization, so no call order matters beyond
 * the type initializer having finished.
 */
using System;

namespace Common.Resources
{
    /// <summary>
    /// The class is not marked static but declares only static members, so an instance adds
    /// nothing; callers use the type name, for example GlobalImageSourceUriClass.warning.
    /// </summary>
    public class GlobalImageSourceUriClass
    {
        /// <summary>
        /// Shared prefix for every entry below: the pack scheme with the application authority,
        /// then the Common.Resources assembly and its Images folder. With the WPF pack convention
        /// the images must be compiled into that assembly as resources. Renaming the assembly or
        /// moving the folder breaks every URI at once, while construction still succeeds.
        /// </summary>
        private const string ConstUriFolder = "pack://application:,,,/Common.Resources;component/Images/";

        /// <summary>
        /// Static field initializers run in textual order when the type initializes. Because the
        /// prefix is absolute, RelativeOrAbsolute gives an absolute Uri here. If any one string
        /// fails to parse, the type initializer throws and every later access to any property
        /// raises TypeInitializationException. Parsing the pack scheme depends on it being
        /// registered with Uri, which WPF's packaging support does once it has loaded.
        /// </summary>
        private static Uri _accept = new Uri(ConstUriFolder + "accept.png",
            System.UriKind.RelativeOrAbsolute);
        private static Uri _auto_angle_feature = new Uri(ConstUriFolder + "auto_angle_feature.bmp",
            System.UriKind.RelativeOrAbsolute);
        private static Uri _auto_circle_feature = new Uri(ConstUriFolder + "auto_circle_feature.bmp",
            System.UriKind.RelativeOrAbsolute);
        private static Uri _auto_cone_feature = new Uri(ConstUriFolder + "auto_cone_feature.bmp",
            System.UriKind.RelativeOrAbsolute);
        private static Uri _auto_corner_feature = new Uri(ConstUriFolder + "auto_corner_feature.bmp",
            System.UriKind.RelativeOrAbsolute);
        private static Uri _auto_cylinder_feature = new Uri(ConstUriFolder + "auto_cylinder_feature.bmp",
            System.UriKind.RelativeOrAbsolute);
        private static Uri _auto_edge_feature = new Uri(ConstUriFolder + "auto_edge_feature.bmp",
            System.UriKind.RelativeOrAbsolute);
        private static Uri _auto_ellipse_feature = new Uri(ConstUriFolder + "auto_ellipse_feature.bmp",
            System.UriKind.RelativeOrAbsolute);
        private static Uri _auto_high_feature = new Uri(ConstUriFolder + "auto_high_feature.bmp",
            System.UriKind.RelativeOrAbsolute);
        private static Uri _auto_line_feature = new Uri(ConstUriFolder + "auto_line_feature.bmp",
            System.UriKind.RelativeOrAbsolute);
        private static Uri _auto_notchslot_feature = new Uri(ConstUriFolder + "auto_notchslot_feature.bmp",
            System.UriKind.RelativeOrAbsolute);
        private static Uri _auto_plane_feature = new Uri(ConstUriFolder + "auto_plane_feature.bmp",
            System.UriKind.RelativeOrAbsolute);
        private static Uri _auto_polygon_feature = new Uri(ConstUriFolder + "auto_polygon_feature.bmp",
            System.UriKind.RelativeOrAbsolute);
        private static Uri _auto_roundslot_feature = new Uri(ConstUriFolder + "auto_roundslot_feature.bmp",
            System.UriKind.RelativeOrAbsolute);
        private static Uri _auto_sphere_feature = new Uri(ConstUriFolder + "auto_sphere_feature.bmp",
            System.UriKind.RelativeOrAbsolute);
        private static Uri _auto_squareslot_feature = new Uri(ConstUriFolder + "auto_squareslot_feature.bmp",
            System.UriKind.RelativeOrAbsolute);
        private static Uri _auto_surface_feature = new Uri(ConstUriFolder + "auto_surface_feature.bmp",
            System.UriKind.RelativeOrAbsolute);
        private static Uri _auto_vector_feature = new Uri(ConstUriFolder + "auto_vector_feature.bmp",
            System.UriKind.RelativeOrAbsolute);
        /// <summary>
        /// File names are copied with their own casing and extension, which vary between bmp, png,
        /// PNG and jpg. A new entry therefore needs the real file name and cannot be built from a
        /// pattern. Here "Const_Circle.PNG" keeps an upper-case extension.
        /// </summary>
        private static Uri _Const_Circle = new Uri(ConstUriFolder + "Const_Circle.PNG",
            System.UriKind.RelativeOrAbsolute);
        private static Uri _Const_Line = new Uri(ConstUriFolder + "Const_Line.PNG",
            System.UriKind.RelativeOrAbsolute);
        private static Uri _const_plane = new Uri(ConstUriFolder + "const_plane.bmp",
            System.UriKind.RelativeOrAbsolute);
        private static Uri _const_point = new Uri(ConstUriFolder + "const_point.bmp",
            System.UriKind.RelativeOrAbsolute);
        private static Uri _const_set = new Uri(ConstUriFolder + "const_set.bmp",
            System.UriKind.RelativeOrAbsolute);
        /// <summary>
        /// The field and property names are chosen independently of the path. This one is
        /// capitalized while its file is "const_slot.png", so renaming a member never changes which
        /// image it points to.
        /// </summary>
        private static Uri _Const_Slot = new Uri(ConstUriFolder + "const_slot.png",
            System.UriKind.RelativeOrAbsolute);
        private static Uri _dimension_angle = new Uri(ConstUriFolder + "dimension_angle.png",
            System.UriKind.RelativeOrAbsolute);
        private static Uri _dimension_distance = new Uri(ConstUriFolder + "dimension_distance.png",
            System.UriKind.RelativeOrAbsolute);
        private static Uri _dimension_location = new Uri(ConstUriFolder + "dimension_location.png",
            System.UriKind.RelativeOrAbsolute);
        private static Uri _dimension_position = new Uri(ConstUriFolder + "dimension_position.png",
            System.UriKind.RelativeOrAbsolute);
        private static Uri _dimension_profile = new Uri(ConstUriFolder + "dimension_profile.png",
            System.UriKind.RelativeOrAbsolute);
        private static Uri _dimension_symmetry = new Uri(ConstUriFolder + "dimension_symmetry.png",
            System.UriKind.RelativeOrAbsolute);
        /// <summary>
        /// "empty" names an image file, empty.bmp. The field holds a real absolute Uri, not null or
        /// a blank value.
        /// </summary>
        private static Uri _empty = new Uri(ConstUriFolder + "empty.bmp",
            System.UriKind.RelativeOrAbsolute);
        /// <summary>
        /// The "_png" suffix exists only in the member name. The path is "error.png", separate from
        /// ErrorNew.png below.
        /// </summary>
        private static Uri _error_png = new Uri(ConstUriFolder + "error.png",
            System.UriKind.RelativeOrAbsolute);
        private static Uri _ErrorNew = new Uri(ConstUriFolder + "ErrorNew.png",
            System.UriKind.RelativeOrAbsolute);
        private static Uri _information_3 = new Uri(ConstUriFolder + "information_3.png",
            System.UriKind.RelativeOrAbsolute);
        private static Uri _Konturpunkt = new Uri(ConstUriFolder + "Konturpunkt.PNG",
            System.UriKind.RelativeOrAbsolute);
        private static Uri _mappen = new Uri(ConstUriFolder + "mappen.png",
            System.UriKind.RelativeOrAbsolute);
        private static Uri _message = new Uri(ConstUriFolder + "message.png",
            System.UriKind.RelativeOrAbsolute);
        /// <summary>
        /// One of the few jpg entries; the string must keep ".jpg" for the URI to name the same
        /// file.
        /// </summary>
        private static Uri _remove = new Uri(ConstUriFolder + "remove.jpg",
            System.UriKind.RelativeOrAbsolute);
        private static Uri _ShapePoints = new Uri(ConstUriFolder + "ShapePoints.png",
            System.UriKind.RelativeOrAbsolute);
        private static Uri _userdefined_feature = new Uri(ConstUriFolder + "userdefined_feature.bmp",
            System.UriKind.RelativeOrAbsolute);
        private static Uri _vs2010_1 = new Uri(ConstUriFolder + "vs2010_1.jpg",
            System.UriKind.RelativeOrAbsolute);
        private static Uri _vw1 = new Uri(ConstUriFolder + "vw1.png",
            System.UriKind.RelativeOrAbsolute);
        private static Uri _warning = new Uri(ConstUriFolder + "warning.png",
            System.UriKind.RelativeOrAbsolute);
        private static Uri _write_vectorpoints = new Uri(ConstUriFolder + "write_vectorpoints.png",
            System.UriKind.RelativeOrAbsolute);
        /// <summary>
        /// Last field. Each image needs both a field in this block and a matching property below; a
        /// field without a property cannot be reached from outside.
        /// </summary>
        private static Uri _xml_file = new Uri(ConstUriFolder + "xml_file.bmp",
            System.UriKind.RelativeOrAbsolute);
        /// <summary>
        /// Each property has only an expression-bodied getter that returns its field. There is no
        /// setter, so callers can read a Uri but cannot swap it. Every read returns the instance
        /// created once during type initialization, without building a new Uri.
        /// </summary>
        public static Uri accept { get => _accept;  }
        public static Uri auto_angle_feature { get => _auto_angle_feature;  }
        public static Uri auto_circle_feature { get => _auto_circle_feature;  }
        public static Uri auto_cone_feature { get => _auto_cone_feature;  }
        public static Uri auto_corner_feature { get => _auto_corner_feature;  }
        public static Uri auto_cylinder_feature { get => _auto_cylinder_feature;  }
        public static Uri auto_edge_feature { get => _auto_edge_feature;  }
        public static Uri auto_ellipse_feature { get => _auto_ellipse_feature;  }
        public static Uri auto_high_feature { get => _auto_high_feature;  }
        public static Uri auto_line_feature { get => _auto_line_feature;  }
        public static Uri auto_notchslot_feature { get => _auto_notchslot_feature;  }
        public static Uri auto_plane_feature { get => _auto_plane_feature;  }
        public static Uri auto_polygon_feature { get => _auto_polygon_feature;  }
        public static Uri auto_roundslot_feature { get => _auto_roundslot_feature;  }
        public static Uri auto_sphere_feature { get => _auto_sphere_feature;  }
        public static Uri auto_squareslot_feature { get => _auto_squareslot_feature;  }
        public static Uri auto_surface_feature { get => _auto_surface_feature;  }
        public static Uri auto_vector_feature { get => _auto_vector_feature;  }
        /// <summary>
        /// Property names match the field names without the leading underscore, including their
        /// mixed casing. A caller must use the exact casing, such as Const_Circle here versus
        /// const_plane next.
        /// </summary>
        public static Uri Const_Circle { get => _Const_Circle;  }
        public static Uri Const_Line { get => _Const_Line;  }
        public static Uri const_plane { get => _const_plane;  }
        public static Uri const_point { get => _const_point;  }
        public static Uri const_set { get => _const_set;  }
        public static Uri Const_Slot { get => _Const_Slot;  }
        public static Uri dimension_angle { get => _dimension_angle;  }
        public static Uri dimension_distance { get => _dimension_distance;  }
        public static Uri dimension_location { get => _dimension_location;  }
        public static Uri dimension_position { get => _dimension_position;  }
        public static Uri dimension_profile { get => _dimension_profile;  }
        public static Uri dimension_symmetry { get => _dimension_symmetry;  }
        /// <summary>
        /// Returns the URI of empty.bmp. Despite the name, it is never null and not an empty
        /// string.
        /// </summary>
        public static Uri empty { get => _empty;  }
        public static Uri error_png { get => _error_png;  }
        public static Uri ErrorNew { get => _ErrorNew;  }
        public static Uri information_3 { get => _information_3;  }
        public static Uri Konturpunkt { get => _Konturpunkt;  }
        public static Uri mappen { get => _mappen;  }
        public static Uri message { get => _message;  }
        public static Uri remove { get => _remove;  }
        public static Uri ShapePoints { get => _ShapePoints;  }
        public static Uri userdefined_feature { get => _userdefined_feature;  }
        public static Uri vs2010_1 { get => _vs2010_1;  }
        public static Uri vw1 { get => _vw1;  }
        public static Uri warning { get => _warning;  }
        public static Uri write_vectorpoints { get => _write_vectorpoints;  }
        /// <summary>
        /// Final property, paired with the last field. When adding an image, add its field above
        /// and a property here, keeping both lists in the same order.
        /// </summary>
        public static Uri xml_file { get => _xml_file;  }
    }
}
