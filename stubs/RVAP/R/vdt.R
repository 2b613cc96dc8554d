# Stand-in for the host's R package RVAP, which is not to be had here: a vdt table is a plain
# tab-separated text file with a header line.

read.vdt <- function(path) {
  read.delim(path, quote = "", check.names = FALSE, stringsAsFactors = FALSE)
}

# data.frame, matrix, numeric, integer, character and factor are written; anything else fails.
write.vdt <- function(x, path) {
  name <- deparse(substitute(x))
  if (is.matrix(x)) {
    x <- as.data.frame(x)
  } else if (is.null(dim(x)) && (is.numeric(x) || is.character(x) || is.factor(x))) {
    x <- setNames(data.frame(x, stringsAsFactors = FALSE), name)
  } else if (!is.data.frame(x)) {
    stop("write.vdt: cannot write an object of class ", class(x)[1])
  }
  write.table(x, path, sep = "\t", quote = FALSE, row.names = FALSE)
  invisible(path)
}
