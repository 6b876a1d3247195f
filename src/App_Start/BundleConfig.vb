Imports System.Web.Optimization

Public Module BundleConfig

    ' The front-end packages come from the npm registry (package.json) and are served by the site.
    ' They are bundled as they are (their .min files when optimizations are on): the minifier does
    ' not read the newer JavaScript in SweetAlert2 or the CSS variables in Bootstrap.
    Public Sub RegisterBundles(bundles As BundleCollection)
        bundles.Add(New Bundle("~/bundles/scripts").Include(
            "~/node_modules/jquery/dist/jquery.js",
            "~/node_modules/bootstrap/dist/js/bootstrap.bundle.js",
            "~/node_modules/sweetalert2/dist/sweetalert2.all.js",
            "~/node_modules/toastr/toastr.js"))
        bundles.Add(New Bundle("~/bundles/styles").Include(
            "~/node_modules/bootstrap/dist/css/bootstrap.css",
            "~/node_modules/toastr/build/toastr.css"))
    End Sub

End Module
