# Builds both programs and the reader stand-in, then runs every test.
# The demo's tests open a window: run under xvfb-run where there is no display.
export LD_LIBRARY_PATH := $(CURDIR)/stubs/PelteNiaHID

test: stubs/PelteNiaHID/libPelteNiaHID.so
	dotnet test 001_WelbeNor/tests
	dotnet test 002_mifareonedemo/tests

stubs/PelteNiaHID/libPelteNiaHID.so: stubs/PelteNiaHID/PelteNiaHID.c
	$(MAKE) -C stubs/PelteNiaHID

.PHONY: test
