/* Stand-in for the Flash uploader Uploadify 2.x: the browser's own file input posts each chosen
   file (Filedata, folder, scriptData) to the 'script' URL and calls the handlers the page gave. */
(function ($) {
  $.fn.uploadify = function (o) {
    var no = function () {};
    return this.each(function () {
      var input = this, n = 0;
      input.multiple = !!o.multi;
      if (o.fileExt) input.accept = o.fileExt.replace(/\*/g, '').replace(/;/g, ',');
      $(input).off('change.uploadify').on('change.uploadify', function (ev) {
        var files = $.makeArray(input.files), left = files.length, done = 0, errors = 0, bytes = 0;
        $.each(files, function (i, file) {
          var id = input.id + (n++), fo = { name: file.name, size: file.size, type: file.name.replace(/^[^.]*/, '') },
            fd = new FormData(), x = new XMLHttpRequest();
          (o.onSelect || no)(ev, id, fo);
          fd.append('folder', o.folder);
          $.each(o.scriptData || {}, function (k, v) { fd.append(k, v); });
          fd.append('Filedata', file);
          x.upload.onprogress = function (e) {
            (o.onProgress || no)(ev, id, fo, { percentage: Math.round(e.loaded * 100 / e.total), bytesLoaded: e.loaded, allBytesLoaded: bytes + e.loaded, speed: 0 });
          };
          x.onloadend = function () {
            if (x.status == 200) { done++; bytes += file.size; (o.onComplete || no)(ev, id, fo, x.responseText, { fileCount: left - 1, speed: 0 }); }
            else { errors++; (o.onError || no)(ev, id, fo, { type: 'HTTP', info: x.status }); }
            if (--left == 0) { input.value = ''; (o.onAllComplete || no)(ev, { filesUploaded: done, errors: errors, allBytesLoaded: bytes, speed: 0 }); }
          };
          x.open('POST', o.script);
          x.send(fd);
        });
      });
    });
  };
})(jQuery);
